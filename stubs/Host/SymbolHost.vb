' Stand-in for the CAD host's API: the host's part. It creates a symbol class by name, fills its
' attributed fields, places it as an equipment and evaluates it, as the host does. The start
' (example/PlaceEquipment) and the tests both go through it.

Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

Namespace StandIn

    Public Class SymbolHost
        ' Each in its attribute's index order.
        Private ReadOnly _inputs As New List(Of KeyValuePair(Of String, InputDouble))
        Private ReadOnly _outputs As New List(Of KeyValuePair(Of String, AssemblyOutput))
        Private ReadOnly _aspects As New List(Of AspectDefinition)

        Public ReadOnly Property Symbol As EquipmentAssemblyDefinition
        Public ReadOnly Property Equipment As Equipment

        Private Sub New(symbol As EquipmentAssemblyDefinition, equipment As Equipment)
            Me.Symbol = symbol
            Me.Equipment = equipment
        End Sub

        ''' <summary>The sorted names of the concrete symbol classes in the assembly.</summary>
        Public Shared Function ClassNames(assembly As Assembly) As List(Of String)
            Return SymbolTypes(assembly).Select(Function(t) t.Name).OrderBy(Function(n) n, StringComparer.Ordinal).ToList()
        End Function

        ''' <summary>
        ''' Creates the class by name, gives each input its default or the value that inputs
        ''' holds under the input's name, places it as an equipment at placement and evaluates it.
        ''' </summary>
        Public Shared Function Place(assembly As Assembly, className As String, inputs As IDictionary(Of String, Double), placement As Matrix4X4) As SymbolHost
            Dim symbolType = SymbolTypes(assembly).FirstOrDefault(Function(t) t.Name = className)
            If symbolType Is Nothing Then Throw New ArgumentException("No symbol class named " & className & ".")
            Dim symbol As EquipmentAssemblyDefinition = Nothing
            Try
                symbol = Activator.CreateInstance(symbolType)
            Catch ex As TargetInvocationException
                ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            End Try
            Dim host As New SymbolHost(symbol, New Equipment With {.Part = New Part With {.PartNumber = className}, .Matrix = placement})
            host.Fill(inputs)
            symbol.Occurrence = host.Equipment
            host.Evaluate()
            Return host
        End Function

        ''' <summary>Sets an input by its attribute name; Evaluate then rebuilds.</summary>
        Public Sub SetInput(name As String, value As Double)
            Named(_inputs, name, "input").Value = value
        End Sub

        ''' <summary>
        ''' Rebuilds the physical outputs, then lets the class create or re-evaluate its assembly
        ''' outputs. These are kept from run to run, so a second run takes the Evaluate* path.
        ''' </summary>
        Public Sub Evaluate()
            For Each aspect In _aspects
                aspect.Outputs.Clear()
            Next
            Symbol.RunConstructOutputs()
            Symbol.EvaluateAssembly()
        End Sub

        ''' <summary>Each input's name and value now (a clamped input gives the clamped value).</summary>
        Public Function Inputs() As List(Of KeyValuePair(Of String, Double))
            Return _inputs.Select(Function(p) New KeyValuePair(Of String, Double)(p.Key, p.Value.Value)).ToList()
        End Function

        ''' <summary>Every aspect's outputs: key and shape.</summary>
        Public Function PhysicalOutputs() As List(Of KeyValuePair(Of String, Geometry3d))
            Return (From aspect In _aspects, output In aspect.Outputs
                    Select New KeyValuePair(Of String, Geometry3d)(output.Key, DirectCast(output.Value, Geometry3d))).ToList()
        End Function

        Public Function AssemblyOutput(name As String) As AssemblyOutput
            Return Named(_outputs, name, "assembly output")
        End Function

        Public Function AssemblyOutputNames() As List(Of String)
            Return _outputs.Select(Function(p) p.Key).ToList()
        End Function

        ''' <summary>A port's location, or a datum shape's location in the world.</summary>
        Public Shared Function LocationOf(output As BusinessObject) As Position
            Dim port = TryCast(output, GenericPort)
            If port IsNot Nothing Then Return port.Location
            Dim shape = DirectCast(output, GenericShape)
            Return shape.Equipment.Matrix.Apply(shape.Position)
        End Function

        ''' <summary>Gives the user control of an output (or takes it back): the class then leaves it as it is.</summary>
        Public Sub SetControlledByUser(output As BusinessObject, value As Boolean)
            If value Then
                Symbol.UserControlled.Add(output)
            Else
                Symbol.UserControlled.Remove(output)
            End If
        End Sub

        Private Shared Function SymbolTypes(assembly As Assembly) As IEnumerable(Of Type)
            Return assembly.GetTypes().Where(Function(t) t.IsSubclassOf(GetType(EquipmentAssemblyDefinition)) AndAlso Not t.IsAbstract)
        End Function

        ''' <summary>Gives each attributed public field of the class a new object, in index order.</summary>
        Private Sub Fill(inputs As IDictionary(Of String, Double))
            For Each field In Symbol.GetType().GetFields(BindingFlags.Public Or BindingFlags.Instance).OrderBy(AddressOf IndexOf)
                Dim value As Object = Nothing
                Dim input = field.GetCustomAttribute(Of InputDoubleAttribute)()
                Dim output = field.GetCustomAttribute(Of AssemblyOutputAttribute)()
                If input IsNot Nothing Then
                    Dim given As Double
                    value = New InputDouble With {.Value = If(inputs.TryGetValue(input.Name, given), given, input.DefaultValue)}
                    _inputs.Add(New KeyValuePair(Of String, InputDouble)(input.Name, value))
                ElseIf output IsNot Nothing Then
                    value = New AssemblyOutput
                    _outputs.Add(New KeyValuePair(Of String, AssemblyOutput)(output.Name, value))
                ElseIf field.IsDefined(GetType(AspectAttribute)) Then
                    value = New AspectDefinition
                    _aspects.Add(value)
                ElseIf field.IsDefined(GetType(InputCatalogPartAttribute)) Then
                    value = New InputCatalogPart
                End If
                If value IsNot Nothing Then field.SetValue(Symbol, value)
            Next
            For Each name In inputs.Keys
                Named(_inputs, name, "input")
            Next
        End Sub

        ''' <summary>The index that the field's input or output attribute gives it (0 for other fields).</summary>
        Private Shared Function IndexOf(field As FieldInfo) As Integer
            Dim input = field.GetCustomAttribute(Of InputDoubleAttribute)()
            Dim output = field.GetCustomAttribute(Of AssemblyOutputAttribute)()
            Return If(input IsNot Nothing, input.Index, If(output IsNot Nothing, output.Index, 0))
        End Function

        Private Function Named(Of T)(items As List(Of KeyValuePair(Of String, T)), name As String, kind As String) As T
            For Each item In items
                If item.Key = name Then Return item.Value
            Next
            Throw New ArgumentException(Symbol.GetType().Name & " has no " & kind & " named " & name & ".")
        End Function
    End Class

End Namespace
