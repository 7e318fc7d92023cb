Imports System.Globalization
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports StandIn

''' <summary>
''' Places one symbol class as the host would and prints its inputs, shapes and assembly outputs:
''' PlaceEquipment CLASS [NAME=VALUE ...] [--at X,Y,Z]. Without arguments it lists the classes.
''' </summary>
Module Program

    ''' <summary>
    ''' Returns the process exit code: 0 after listing the classes or printing a placed symbol, 1
    ''' when an ArgumentException reports a bad argument. Other exceptions are not caught here.
    ''' </summary>
    Function Main(args As String()) As Integer
        ' The symbol assembly is found through one class known to be in it. ClassNames and Place
        ' then search that assembly for every concrete EquipmentAssemblyDefinition subclass.
        Dim symbols = GetType(Global.Dallatia.SP3D.Content.EquipmentAssemblyClass.LLA_MPM).Assembly
        If args.Length = 0 Then
            SymbolHost.ClassNames(symbols).ForEach(AddressOf Console.WriteLine)
            Return 0
        End If

        Dim host As SymbolHost
        Try
            Dim inputs As New Dictionary(Of String, Double)
            Dim placement As New Matrix4X4()
            ' args(0) is the class name, so the options start at index 1.
            Dim i = 1
            While i < args.Length
                ' A trailing "--at" with no value after it falls to the NAME=VALUE branch and is
                ' rejected there because it has no "=".
                If args(i) = "--at" AndAlso i + 1 < args.Length Then
                    Dim xyz = args(i + 1).Split(","c)
                    If xyz.Length <> 3 Then Throw New ArgumentException("--at takes X,Y,Z: " & args(i + 1))
                    For k = 0 To 2
                        ' Slots 12 to 14 hold the origin, so the placement only translates and the
                        ' axes stay identity. For example, "--at 1,2,3" puts the origin at (1, 2,
                        ' 3), and a later --at overwrites an earlier one.
                        placement.SetIndexValue(12 + k, Number(xyz(k)))
                    Next
                    i += 2
                Else
                    ' Only the first "=" splits. A name given twice keeps its last value.
                    Dim pair = args(i).Split(New Char() {"="c}, 2)
                    If pair.Length <> 2 Then Throw New ArgumentException("Expected NAME=VALUE: " & args(i))
                    inputs(pair(0)) = Number(pair(1))
                    i += 1
                End If
            End While
            ' Place also raises ArgumentException for an unknown class or for an input name the
            ' class does not declare, so both end with exit code 1.
            host = SymbolHost.Place(symbols, args(0), inputs, placement)
        Catch ex As ArgumentException
            Console.WriteLine(ex.Message)
            Return 1
        End Try

        Console.WriteLine("Inputs:")
        ' Lists every input in its attribute's index order, including those left at their default.
        For Each item In host.Inputs()
            Console.WriteLine("  {0} = {1}", item.Key, Text(item.Value))
        Next
        Console.WriteLine("Physical outputs:")
        For Each output In host.PhysicalOutputs()
            ' The shapes are built in the equipment's axes; the host shows them where it stands.
            Dim points = output.Value.Points.Select(AddressOf host.Equipment.Matrix.Apply).ToList()
            ' Prints the world-axis bounds of all points in the shape.
            Console.WriteLine("  {0}  {1}  X {2}..{3}  Y {4}..{5}  Z {6}..{7}", output.Key, output.Value.GetType().Name,
                              Text(points.Min(Function(p) p.X)), Text(points.Max(Function(p) p.X)),
                              Text(points.Min(Function(p) p.Y)), Text(points.Max(Function(p) p.Y)),
                              Text(points.Min(Function(p) p.Z)), Text(points.Max(Function(p) p.Z)))
        Next
        Console.WriteLine("Assembly outputs:")
        For Each name In host.AssemblyOutputNames()
            Dim output = host.AssemblyOutput(name).Output
            If output Is Nothing Then
                Console.WriteLine("  {0}  Nothing", name)
                Continue For
            End If
            ' A port's location is already in world coordinates, while a datum shape's position is
            ' mapped through the equipment matrix.
            Dim line = String.Format("  {0}  at {1}", name, Text(SymbolHost.LocationOf(output)))
            If TypeOf output Is GenericPort Then
                Dim normal = DirectCast(output, GenericPort).NormalVector
                ' The normal is copied into a Position only so it can reuse the same formatter.
                line &= "  normal " & Text(New Position(normal.X, normal.Y, normal.Z))
            End If
            Console.WriteLine(line)
        Next
        Return 0
    End Function

    Private Function Number(s As String) As Double
        Dim value As Double
        ' Invariant culture makes "1.5" parse the same on every machine and rejects "1,5", so a
        ' comma never becomes a decimal point inside the --at X,Y,Z list.
        If Not Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, value) Then
            Throw New ArgumentException("Not a number: " & s)
        End If
        Return value
    End Function

    Private Function Text(value As Double) As String
        ' Uses six fixed decimals in invariant culture, for example 0.5 gives "0.500000".
        Return value.ToString("0.000000", CultureInfo.InvariantCulture)
    End Function

    Private Function Text(p As Position) As String
        Return "(" & Text(p.X) & ", " & Text(p.Y) & ", " & Text(p.Z) & ")"
    End Function

End Module
