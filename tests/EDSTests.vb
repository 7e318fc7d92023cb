Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

''' <summary>
''' Each theory takes the class name as data, so the same port and guard checks run unchanged across
''' the EDS classes listed in its InlineData rows.
''' </summary>
Public Class EDSTests

    <Theory>
    <InlineData("EDS1BDeadEndSingleG")>
    <InlineData("EDS1BDeadEndTwoG")>
    <InlineData("EDS2BDeadEndSingleG")>
    <InlineData("EDS2BDeadEndTwoG")>
    <InlineData("EDS2B1BDeadEndTwoG")>
    <InlineData("EDSESDeadEndSingleG")>
    Public Sub DeadEnd_CablePort1_SitsAtTheHubEnd(className As String)
        ' X = -DimHubDist = -0.01905; Z = -(DimLen + 2 DimHubH) / 2 = -(0.12938125 + 0.041275) / 2;
        ' the quarter turn about Y sends the normal along local -Z.
        Dim host = Place(className)
        ' Y stays 0 in both placements, and the second placement shows the local offsets simply
        ' add to the origin: 1 - 0.03 = 0.97 and 3 - 0.1206375 = 2.8793625.
        AssertAt(host, "CablePort1", -0.01905, 0, -0.085328125)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        ' DimHubDist = 0.03, DimLen = 0.2, origin (1, 2, 3): X = 1 - 0.03, Z = 3 - (0.2 + 0.041275) / 2.
        AssertAt(Place(className, New Dictionary(Of String, Double) From {{"DimHubDist", 0.03}, {"DimLen", 0.2}}, 1, 2, 3),
                 "CablePort1", 0.97, 2, 2.8793625)
    End Sub

    <Theory>
    <InlineData("EDS1BThruFeedSingleG")>
    <InlineData("EDS1BThruFeedTwoG")>
    <InlineData("EDS2BThruFeedSingleG")>
    <InlineData("EDS2BThruFeedTwoG")>
    <InlineData("EDS2B1BThruFeedTwoG")>
    <InlineData("EDSESThruFeedSingleG")>
    Public Sub ThruFeed_CablePorts_SitAtBothHubEnds(className As String)
        ' Z = ±(DimLen + 2 DimHubH) / 2 = ±(0.12938125 + 0.041275) / 2; both normals along -Z.
        Dim host = Place(className)
        ' CablePort1 takes the +Z hub end and CablePort2 the -Z end; in the DeadEnd classes the
        ' single CablePort1 sits at -Z instead.
        AssertAt(host, "CablePort1", -0.01905, 0, 0.085328125)
        AssertAt(host, "CablePort2", -0.01905, 0, -0.085328125)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        AssertNormal(host, "CablePort2", 0, 0, -1)
        ' DimHubDist = 0.03, DimLen = 0.2, origin (1, 2, 3): Z = 3 ± (0.2 + 0.041275) / 2.
        host = Place(className, New Dictionary(Of String, Double) From {{"DimHubDist", 0.03}, {"DimLen", 0.2}}, 1, 2, 3)
        ' 0.2 + 0.041275 = 0.241275 and half of it is 0.1206375, so the ports land at 3.1206375
        ' and 2.8793625; DimHubH is not changed, so 2 DimHubH keeps its 0.041275 default.
        AssertAt(host, "CablePort1", 0.97, 2, 3.1206375)
        AssertAt(host, "CablePort2", 0.97, 2, 2.8793625)
    End Sub

    ''' <summary>Each guard drops its shapes and only those; coverShapes counts the Surface* shapes.</summary>
    <Theory>
    <InlineData("EDS1BDeadEndSingleG", 3)>
    <InlineData("EDS1BDeadEndTwoG", 6)>
    <InlineData("EDS1BThruFeedSingleG", 3)>
    <InlineData("EDS1BThruFeedTwoG", 6)>
    <InlineData("EDS2BDeadEndSingleG", 4)>
    <InlineData("EDS2BDeadEndTwoG", 8)>
    <InlineData("EDS2BThruFeedSingleG", 4)>
    <InlineData("EDS2BThruFeedTwoG", 8)>
    <InlineData("EDS2B1BDeadEndTwoG", 7)>
    <InlineData("EDS2B1BThruFeedTwoG", 7)>
    <InlineData("EDSESDeadEndSingleG", 5)>
    <InlineData("EDSESThruFeedSingleG", 5)>
    Public Sub Guards_DropTheirShapes(className As String, coverShapes As Integer)
        ' The default shape list is the baseline that every drop check below compares against.
        Dim all = Shapes(className, New Dictionary(Of String, Double))
        ' The six shapes common to every class here are the ones named below (BodyBox1, Bolt1,
        ' Bolt2, MountBox1, MountBox2, HubCylinder1); the rest are the Surface shapes.
        Assert.Equal(6 + coverShapes, all.Count)
        AssertDrops(className, all, New Dictionary(Of String, Double) From {{"DimInDep", 0}}, "BodyBox1")
        AssertDrops(className, all, New Dictionary(Of String, Double) From {{"DimMThk", 0}}, "Bolt1", "Bolt2")
        ' DimHubH at 0 on its own keeps HubCylinder1; the next check shows the cylinder goes only
        ' once DimLen is 0 as well.
        AssertDrops(className, all, New Dictionary(Of String, Double) From {{"DimHubH", 0}}, "MountBox1", "MountBox2")
        AssertDrops(className, all, New Dictionary(Of String, Double) From {{"DimHubH", 0}, {"DimLen", 0}}, "HubCylinder1", "MountBox1", "MountBox2")
        ' The cover shapes are found by prefix rather than listed, and their count is pinned to
        ' coverShapes, so a class that gains or loses a Surface shape fails here before the
        ' DimSThk check runs.
        Dim cover = all.Where(Function(k) k.StartsWith("Surface")).ToArray()
        Assert.Equal(coverShapes, cover.Length)
        AssertDrops(className, all, New Dictionary(Of String, Double) From {{"DimSThk", 0}}, cover)
    End Sub

    ''' <summary>
    ''' Returns the physical output keys in the order the host gives them; AssertDrops depends on
    ''' that order.
    ''' </summary>
    Private Shared Function Shapes(className As String, inputs As IDictionary(Of String, Double)) As List(Of String)
        Return Place(className, inputs).PhysicalOutputs().Select(Function(o) o.Key).ToList()
    End Function

    ''' <summary>
    ''' Every dropped key must be present with the defaults, and the changed placement must return
    ''' exactly the remaining keys in their original order, so an extra, missing or reordered shape
    ''' fails.
    ''' </summary>
    Private Shared Sub AssertDrops(className As String, all As List(Of String), inputs As IDictionary(Of String, Double), ParamArray dropped As String())
        Assert.All(dropped, Sub(k) Assert.Contains(k, all))
        Assert.Equal(all.Where(Function(k) Not dropped.Contains(k)), Shapes(className, inputs))
    End Sub

End Class
