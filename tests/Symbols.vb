Imports Ingr.SP3D.Common.Middle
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

End Module
