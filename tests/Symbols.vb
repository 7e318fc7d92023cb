Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

''' <summary>Places a symbol class through the stand-in's host, as PlaceEquipment does.</summary>
Friend Module Symbols

    ''' <summary>Inputs by attribute name; x, y, z place the equipment's origin.</summary>
    Friend Function Place(className As String, Optional inputs As IDictionary(Of String, Double) = Nothing,
                          Optional x As Double = 0, Optional y As Double = 0, Optional z As Double = 0) As SymbolHost
        Dim placement As New Matrix4X4()
        placement.SetIndexValue(12, x)
        placement.SetIndexValue(13, y)
        placement.SetIndexValue(14, z)
        Return SymbolHost.Place(GetType(Global.Dallatia.SP3D.Content.EquipmentAssemblyClass.LLA_MPM).Assembly,
                                className, If(inputs, New Dictionary(Of String, Double)), placement)
    End Function

    ''' <summary>Where an assembly output of the placed class lies, within 1e-6.</summary>
    Friend Sub AssertAt(host As SymbolHost, output As String, x As Double, y As Double, z As Double)
        Dim p = SymbolHost.LocationOf(host.AssemblyOutput(output).Output)
        Assert.Equal(x, p.X, 0.000001)
        Assert.Equal(y, p.Y, 0.000001)
        Assert.Equal(z, p.Z, 0.000001)
    End Sub

    ''' <summary>Which way a cable port of the placed class faces, within 1e-6.</summary>
    Friend Sub AssertNormal(host As SymbolHost, port As String, x As Double, y As Double, z As Double)
        Dim n = DirectCast(host.AssemblyOutput(port).Output, GenericPort).NormalVector
        Assert.Equal(x, n.X, 0.000001)
        Assert.Equal(y, n.Y, 0.000001)
        Assert.Equal(z, n.Z, 0.000001)
    End Sub

    ''' <summary>Whether the placed class built a shape under that key.</summary>
    Friend Function Has(host As SymbolHost, shape As String) As Boolean
        Return host.PhysicalOutputs().Any(Function(o) o.Key = shape)
    End Function

    ''' <summary>The shape is built with the defaults; with the one input set, it is dropped and kept is still built.</summary>
    Friend Sub AssertGuardDrops(className As String, input As String, value As Double, dropped As String, kept As String)
        Assert.True(Has(Place(className), dropped))
        Dim host = Place(className, New Dictionary(Of String, Double) From {{input, value}})
        Assert.False(Has(host, dropped))
        Assert.True(Has(host, kept))
    End Sub

    ''' <summary>The least and greatest coordinate (axis 0 = X, 1 = Y, 2 = Z) of a shape, in the equipment's axes.</summary>
    Friend Sub AssertSpan(host As SymbolHost, shape As String, axis As Integer, low As Double, high As Double)
        Dim values = host.PhysicalOutputs().Single(Function(o) o.Key = shape).Value.Points.Select(Function(p) {p.X, p.Y, p.Z}(axis)).ToList()
        Assert.Equal(low, values.Min(), 0.000001)
        Assert.Equal(high, values.Max(), 0.000001)
    End Sub

    ''' <summary>The X, Y and Z range of a shape, in the equipment's axes.</summary>
    Friend Sub AssertRange(host As SymbolHost, shape As String, x0 As Double, x1 As Double, y0 As Double, y1 As Double, z0 As Double, z1 As Double)
        AssertSpan(host, shape, 0, x0, x1)
        AssertSpan(host, shape, 1, y0, y1)
        AssertSpan(host, shape, 2, z0, z1)
    End Sub

End Module
