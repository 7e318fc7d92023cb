Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

''' <summary>
''' Each fact places a class twice: once with its defaults at the origin, and once with the Moved
''' inputs at (1, 2, 3). The SingleG and TwoG variants of a class expect the same port positions.
''' The ThruFeed variants add CablePort2, mirrored onto the -Z hub end.
''' </summary>
Public Class EDSMSTests

    ' DimHubDist = DimHubH = 0.03 with the origin at (1, 2, 3): every port's X is 1 - 0.03 = 0.97,
    ' its Z 3 + (DimLen + 0.06) / 2 on the +Z hub end and 3 - (DimLen + 0.06) / 2 on the -Z end.
    Private Shared ReadOnly Moved As New Dictionary(Of String, Double) From {{"DimHubDist", 0.03}, {"DimHubH", 0.03}}

    ''' <summary>The port lies at (x, y, z) and, after its quarter turn about Y, faces -Z.</summary>
    Private Shared Sub AssertPort(host As SymbolHost, output As String, x As Double, y As Double, z As Double)
        AssertAt(host, output, x, y, z)
        ' The -Z normal is expected on both hub ends, including the ThruFeed classes' CablePort1,
        ' which sits on the +Z end.
        AssertNormal(host, output, 0, 0, -1)
    End Sub

    ''' <summary>
    ''' DimHubH defaults to 0.0206375, so 2 DimHubH = 0.041275; the dead-end port lies on the -Z hub
    ''' end.
    ''' </summary>
    <Fact>
    Public Sub EDSMSDeadEndSingleG_CablePort1_SitsOnTheHubEnd()
        ' X = -DimHubDist; Z = -(DimLen + 2 DimHubH) / 2 = -(0.12938125 + 0.041275) / 2.
        AssertPort(Place("EDSMSDeadEndSingleG"), "CablePort1", -0.022225, 0, -0.085328125)
        ' Z = 3 - (0.12938125 + 0.06) / 2.
        AssertPort(Place("EDSMSDeadEndSingleG", Moved, 1, 2, 3), "CablePort1", 0.97, 2, 2.905309375)
    End Sub

    ''' <summary>
    ''' The TwoG variant expects exactly the SingleG numbers at both placements, so its extra
    ''' SurfaceCover2 shapes leave the hub port where it was.
    ''' </summary>
    <Fact>
    Public Sub EDSMSDeadEndTwoG_CablePort1_SitsOnTheHubEnd()
        AssertPort(Place("EDSMSDeadEndTwoG"), "CablePort1", -0.022225, 0, -0.085328125)
        AssertPort(Place("EDSMSDeadEndTwoG", Moved, 1, 2, 3), "CablePort1", 0.97, 2, 2.905309375)
    End Sub

    ''' <summary>
    ''' CablePort1 sits on the +Z hub end and CablePort2 mirrors it on -Z. Once moved, they lie at 3
    ''' ± 0.094690625, that is 3.094690625 and 2.905309375.
    ''' </summary>
    <Fact>
    Public Sub EDSMSThruFeedSingleG_CablePorts_SitOnBothHubEnds()
        ' Z = +-(0.12938125 + 2 * 0.0206375) / 2.
        Dim host = Place("EDSMSThruFeedSingleG")
        AssertPort(host, "CablePort1", -0.022225, 0, 0.085328125)
        AssertPort(host, "CablePort2", -0.022225, 0, -0.085328125)
        host = Place("EDSMSThruFeedSingleG", Moved, 1, 2, 3)
        AssertPort(host, "CablePort1", 0.97, 2, 3.094690625)
        AssertPort(host, "CablePort2", 0.97, 2, 2.905309375)
    End Sub

    <Fact>
    Public Sub EDSMSThruFeedTwoG_CablePorts_SitOnBothHubEnds()
        Dim host = Place("EDSMSThruFeedTwoG")
        AssertPort(host, "CablePort1", -0.022225, 0, 0.085328125)
        AssertPort(host, "CablePort2", -0.022225, 0, -0.085328125)
        host = Place("EDSMSThruFeedTwoG", Moved, 1, 2, 3)
        AssertPort(host, "CablePort1", 0.97, 2, 3.094690625)
        AssertPort(host, "CablePort2", 0.97, 2, 2.905309375)
    End Sub

    ''' <summary>
    ''' The SRH classes default DimHubDist to 0.01905 rather than 0.022225, while their default Z
    ''' matches the EDSMS classes. Moved sets DimHubDist to 0.03, so their moved positions equal the
    ''' EDSMS ones.
    ''' </summary>
    <Fact>
    Public Sub EDSSRHDeadEndSingleG_CablePort1_SitsOnTheHubEnd()
        ' DimHubDist = 0.01905 here.
        AssertPort(Place("EDSSRHDeadEndSingleG"), "CablePort1", -0.01905, 0, -0.085328125)
        AssertPort(Place("EDSSRHDeadEndSingleG", Moved, 1, 2, 3), "CablePort1", 0.97, 2, 2.905309375)
    End Sub

    <Fact>
    Public Sub EDSSRHDeadEndTwoG_CablePort1_SitsOnTheHubEnd()
        AssertPort(Place("EDSSRHDeadEndTwoG"), "CablePort1", -0.01905, 0, -0.085328125)
        AssertPort(Place("EDSSRHDeadEndTwoG", Moved, 1, 2, 3), "CablePort1", 0.97, 2, 2.905309375)
    End Sub

    ''' <summary>
    ''' These are the same two hub-end ports as in the EDSMS thru-feed test; only the default X
    ''' differs, by the smaller DimHubDist.
    ''' </summary>
    <Fact>
    Public Sub EDSSRHThruFeedSingleG_CablePorts_SitOnBothHubEnds()
        Dim host = Place("EDSSRHThruFeedSingleG")
        AssertPort(host, "CablePort1", -0.01905, 0, 0.085328125)
        AssertPort(host, "CablePort2", -0.01905, 0, -0.085328125)
        host = Place("EDSSRHThruFeedSingleG", Moved, 1, 2, 3)
        AssertPort(host, "CablePort1", 0.97, 2, 3.094690625)
        AssertPort(host, "CablePort2", 0.97, 2, 2.905309375)
    End Sub

    <Fact>
    Public Sub EDSSRHThruFeedTwoG_CablePorts_SitOnBothHubEnds()
        Dim host = Place("EDSSRHThruFeedTwoG")
        AssertPort(host, "CablePort1", -0.01905, 0, 0.085328125)
        AssertPort(host, "CablePort2", -0.01905, 0, -0.085328125)
        host = Place("EDSSRHThruFeedTwoG", Moved, 1, 2, 3)
        AssertPort(host, "CablePort1", 0.97, 2, 3.094690625)
        AssertPort(host, "CablePort2", 0.97, 2, 2.905309375)
    End Sub

    <Fact>
    Public Sub EDSSSDeadEndSingleG_CablePort1_SitsOnTheHubEnd()
        ' DimLen = 0.130175 here: Z = -(0.130175 + 0.041275) / 2, then 3 - (0.130175 + 0.06) / 2.
        AssertPort(Place("EDSSSDeadEndSingleG"), "CablePort1", -0.022225, 0, -0.085725)
        AssertPort(Place("EDSSSDeadEndSingleG", Moved, 1, 2, 3), "CablePort1", 0.97, 2, 2.9049125)
    End Sub

    ''' <summary>
    ''' With DimLen = 0.130175 the moved hub ends lie at 3 ± 0.190175 / 2, that is 3.0950875 and
    ''' 2.9049125.
    ''' </summary>
    <Fact>
    Public Sub EDSSSThruFeedSingleG_CablePorts_SitOnBothHubEnds()
        Dim host = Place("EDSSSThruFeedSingleG")
        AssertPort(host, "CablePort1", -0.022225, 0, 0.085725)
        AssertPort(host, "CablePort2", -0.022225, 0, -0.085725)
        host = Place("EDSSSThruFeedSingleG", Moved, 1, 2, 3)
        AssertPort(host, "CablePort1", 0.97, 2, 3.0950875)
        AssertPort(host, "CablePort2", 0.97, 2, 2.9049125)
    End Sub

    ''' <summary>
    ''' The EFDMS classes expect the same numbers as the EDSMS ones at both placements.
    ''' </summary>
    <Fact>
    Public Sub EFDMSDeadEndSingleG_CablePort1_SitsOnTheHubEnd()
        AssertPort(Place("EFDMSDeadEndSingleG"), "CablePort1", -0.022225, 0, -0.085328125)
        AssertPort(Place("EFDMSDeadEndSingleG", Moved, 1, 2, 3), "CablePort1", 0.97, 2, 2.905309375)
    End Sub

    <Fact>
    Public Sub EFDMSThruFeedSingleG_CablePorts_SitOnBothHubEnds()
        Dim host = Place("EFDMSThruFeedSingleG")
        AssertPort(host, "CablePort1", -0.022225, 0, 0.085328125)
        AssertPort(host, "CablePort2", -0.022225, 0, -0.085328125)
        host = Place("EFDMSThruFeedSingleG", Moved, 1, 2, 3)
        AssertPort(host, "CablePort1", 0.97, 2, 3.094690625)
        AssertPort(host, "CablePort2", 0.97, 2, 2.905309375)
    End Sub

    ''' <summary>
    ''' Each guarded shape is there with the defaults and gone once its size is zero; only the
    ''' unguarded cover prisms are left.
    ''' </summary>
    <Theory>
    <InlineData("EDSMSDeadEndSingleG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 SurfaceCoverBox1 SurfaceCoverBox2", "SurfaceCoverPrism1")>
    <InlineData("EDSMSDeadEndTwoG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 SurfaceCoverBox1 SurfaceCoverBox2 SurfaceCover2Box1 SurfaceCover2Box2", "SurfaceCoverPrism1 SurfaceCover2Prism1")>
    <InlineData("EDSMSThruFeedSingleG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 SurfaceCoverBox1 SurfaceCoverBox2", "SurfaceCoverPrism1")>
    <InlineData("EDSMSThruFeedTwoG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 SurfaceCoverBox1 SurfaceCoverBox2 SurfaceCover2Box1 SurfaceCover2Box2", "SurfaceCoverPrism1 SurfaceCover2Prism1")>
    <InlineData("EDSSRHDeadEndSingleG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 ExtrudedSolid1 SurfaceCoverBox1 SurfaceCoverBox2", "SurfaceCoverPrism1")>
    <InlineData("EDSSRHDeadEndTwoG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 ExtrudedSolid1 SurfaceCoverBox1 SurfaceCoverBox2 Extruded2Solid1 SurfaceCover2Box1 SurfaceCover2Box2", "SurfaceCoverPrism1 SurfaceCover2Prism1")>
    <InlineData("EDSSRHThruFeedSingleG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 ExtrudedSolid1 SurfaceCoverBox1 SurfaceCoverBox2", "SurfaceCoverPrism1")>
    <InlineData("EDSSRHThruFeedTwoG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 ExtrudedSolid1 SurfaceCoverBox1 SurfaceCoverBox2 Extruded2Solid1 SurfaceCover2Box1 SurfaceCover2Box2", "SurfaceCoverPrism1 SurfaceCover2Prism1")>
    <InlineData("EDSSSDeadEndSingleG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 SurfaceCoverBox1 SurfaceCoverBox2", "SurfaceCoverPrism1")>
    <InlineData("EDSSSThruFeedSingleG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 SurfaceCoverBox1 SurfaceCoverBox2", "SurfaceCoverPrism1")>
    <InlineData("EFDMSDeadEndSingleG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 SurfaceCoverBox1 SurfaceCoverBox2", "SurfaceCoverPrism1")>
    <InlineData("EFDMSThruFeedSingleG", "BodyBox1 HubCylinder1 Bolt1 Bolt2 MountBox1 MountBox2 SurfaceCoverBox1 SurfaceCoverBox2", "SurfaceCoverPrism1")>
    Public Sub ZeroSizes_DropTheGuardedShapes(className As String, guarded As String, unguarded As String)
        ' Sorting the keys makes the check independent of the order in which PhysicalOutputs
        ' yields them. Assert.Equal then compares the sequences element by element, so a missing,
        ' extra or repeated name fails.
        Dim keys = Function(host As SymbolHost) host.PhysicalOutputs().Select(Function(p) p.Key).OrderBy(Function(k) k)
        ' With default inputs, every guarded and unguarded shape must be present, and nothing
        ' else.
        Assert.Equal((guarded & " " & unguarded).Split(" "c).OrderBy(Function(k) k), keys(Place(className)))
        ' The hub's guard is DimLen + DimHubH (or + 2 DimHubH) > 0, the rest one size each.
        Dim zero As New Dictionary(Of String, Double)
        ' DimLen and DimHubH are both zeroed because the hub's guard adds them. Zeroing only
        ' DimLen would leave a positive sum, 0 + 0.0206375.
        For Each name In {"DimInDep", "DimLen", "DimHubH", "DimMThk", "DimSThk", "DimSW"}
            zero(name) = 0
        Next
        ' Zeroing all six sizes in one placement removes every guarded shape, so exactly the prism
        ' names must remain.
        Assert.Equal(unguarded.Split(" "c).OrderBy(Function(k) k), keys(Place(className, zero)))
    End Sub

End Class
