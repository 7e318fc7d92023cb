Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

''' <summary>
''' Each Fact passes its class to a shared private helper, and the guard checks match shapes by key
''' prefix instead of comparing whole lists.
''' </summary>
Public Class EDSXTests

    ''' <summary>
    ''' Eight names, one for each combination of the CS or SS, DE or TF, and SG or TG parts;
    ''' EDSX_Guards_DropTheirShapes reads these parts to choose its expectations for each class.
    ''' </summary>
    Private Shared ReadOnly EDSX As String() = {"EDSXCS_DE_SG", "EDSXCS_DE_TG", "EDSXCS_TF_SG", "EDSXCS_TF_TG",
                                                "EDSXSS_DE_SG", "EDSXSS_DE_TG", "EDSXSS_TF_SG", "EDSXSS_TF_TG"}
    ''' <summary>
    ''' Only SingleG EFS classes are listed; EFS_Guards_DropTheirShapes walks these six.
    ''' </summary>
    Private Shared ReadOnly EFS As String() = {"EFS1BDeadEndSingleG", "EFS1BThruFeedSingleG", "EFS2BDeadEndSingleG",
                                               "EFS2BThruFeedSingleG", "EFSESDeadEndSingleG", "EFSESThruFeedSingleG"}

    ' EDSX: CablePort1 at (-F, 0, B/2 + E) facing +Z, CablePort2 at (-F, 0, B/2 + E - ThruFeed) facing -Z.
    ' Defaults: F = 0.01905, B/2 + E = 0.064643 + 0.020574 = 0.085217, less ThruFeed 0.172212 = -0.086995.
    ' EFS: the ports at (-HubDist, 0, -+(Len/2 + HubH)), both facing -Z; 0.064690625 + 0.0206375 = 0.085328125.

    Private Shared Sub DeadEnd(className As String)
        Dim host = Place(className)
        AssertAt(host, "CablePort1", -0.01905, 0, 0.085217)
        ' Unlike the EDS and EFS ports, this dead-end port faces +Z.
        AssertNormal(host, "CablePort1", 0, 0, 1)
        ' B = 0.2 and F = 0.03 at (1, 2, 3): X = 1 - 0.03, Z = 3 + 0.1 + 0.020574.
        AssertAt(Place(className, New Dictionary(Of String, Double) From {{"DimB", 0.2}, {"DimF", 0.03}}, 1, 2, 3),
                 "CablePort1", 0.97, 2, 3.120574)
    End Sub

    Private Shared Sub ThruFeed(className As String)
        Dim host = Place(className)
        ' Port 1 is placed exactly as in DeadEnd; the ThruFeed classes add only the second port.
        AssertAt(host, "CablePort1", -0.01905, 0, 0.085217)
        AssertNormal(host, "CablePort1", 0, 0, 1)
        AssertAt(host, "CablePort2", -0.01905, 0, -0.086995)
        AssertNormal(host, "CablePort2", 0, 0, -1)
        ' F = 0.03 and ThruFeed = 0.3 at (1, 2, 3): port 1 stays 0.085217 up, port 2 goes to 0.085217 - 0.3.
        host = Place(className, New Dictionary(Of String, Double) From {{"DimF", 0.03}, {"DimThruFeed", 0.3}}, 1, 2, 3)
        ' Changing DimThruFeed leaves port 1 at 3 + 0.085217 = 3.085217, so only port 2 depends on
        ' it: 3.085217 - 0.3 = 2.785217.
        AssertAt(host, "CablePort1", 0.97, 2, 3.085217)
        AssertAt(host, "CablePort2", 0.97, 2, 2.785217)
    End Sub

    ''' <summary>
    ''' ports decides which port sits at the -Z hub foot: the single port of a DeadEnd class, or
    ''' CablePort2 of a ThruFeed class, whose CablePort1 then takes the +Z end.
    ''' </summary>
    Private Shared Sub FeedFitting(className As String, ports As Integer)
        Dim host = Place(className)
        Dim name = If(ports = 1, "CablePort1", "CablePort2")
        AssertAt(host, name, -0.01905, 0, -0.085328125)
        AssertNormal(host, name, 0, 0, -1)
        ' HubDist = 0.025 and HubH = 0.03 at (1, 2, 3): Len/2 + HubH = 0.064690625 + 0.03.
        host = Place(className, New Dictionary(Of String, Double) From {{"DimHubDist", 0.025}, {"DimHubH", 0.03}}, 1, 2, 3)
        ' 3 - (0.064690625 + 0.03) = 2.905309375 and X = 1 - 0.025; DimLen keeps its default, so
        ' only HubH moves Z.
        AssertAt(host, name, 0.975, 2, 2.905309375)
        If ports = 2 Then
            ' The mirrored port: 3 + 0.094690625 = 3.094690625, facing -Z like its partner.
            AssertAt(host, "CablePort1", 0.975, 2, 3.094690625)
            AssertNormal(host, "CablePort1", 0, 0, -1)
        End If
    End Sub

    <Fact>
    Public Sub EDSXCS_DE_SG_CablePort1_SitsOnTheHub()
        DeadEnd("EDSXCS_DE_SG")
    End Sub

    <Fact>
    Public Sub EDSXCS_DE_TG_CablePort1_SitsOnTheHub()
        DeadEnd("EDSXCS_DE_TG")
    End Sub

    <Fact>
    Public Sub EDSXCS_TF_SG_CablePorts_SitThruFeedApart()
        ThruFeed("EDSXCS_TF_SG")
    End Sub

    <Fact>
    Public Sub EDSXCS_TF_TG_CablePorts_SitThruFeedApart()
        ThruFeed("EDSXCS_TF_TG")
    End Sub

    <Fact>
    Public Sub EDSXSS_DE_SG_CablePort1_SitsOnTheHub()
        DeadEnd("EDSXSS_DE_SG")
    End Sub

    <Fact>
    Public Sub EDSXSS_DE_TG_CablePort1_SitsOnTheHub()
        DeadEnd("EDSXSS_DE_TG")
    End Sub

    <Fact>
    Public Sub EDSXSS_TF_SG_CablePorts_SitThruFeedApart()
        ThruFeed("EDSXSS_TF_SG")
    End Sub

    <Fact>
    Public Sub EDSXSS_TF_TG_CablePorts_SitThruFeedApart()
        ThruFeed("EDSXSS_TF_TG")
    End Sub

    <Fact>
    Public Sub EFS1BDeadEndSingleG_CablePort1_SitsAtTheHubFoot()
        FeedFitting("EFS1BDeadEndSingleG", 1)
    End Sub

    <Fact>
    Public Sub EFS1BThruFeedSingleG_CablePorts_SitAtBothHubEnds()
        FeedFitting("EFS1BThruFeedSingleG", 2)
    End Sub

    <Fact>
    Public Sub EFS2BDeadEndSingleG_CablePort1_SitsAtTheHubFoot()
        FeedFitting("EFS2BDeadEndSingleG", 1)
    End Sub

    <Fact>
    Public Sub EFS2BThruFeedSingleG_CablePorts_SitAtBothHubEnds()
        FeedFitting("EFS2BThruFeedSingleG", 2)
    End Sub

    <Fact>
    Public Sub EFSESDeadEndSingleG_CablePort1_SitsAtTheHubFoot()
        FeedFitting("EFSESDeadEndSingleG", 1)
    End Sub

    <Fact>
    Public Sub EFSESThruFeedSingleG_CablePorts_SitAtBothHubEnds()
        FeedFitting("EFSESThruFeedSingleG", 2)
    End Sub

    <Fact>
    Public Sub EDSX_Guards_DropTheirShapes()
        For Each c In EDSX
            ' A prefix such as BoltHole or MountPlate covers every shape whose key starts with it,
            ' so some such shape must exist with the defaults and none may be left after the
            ' change.
            AssertDropped(c, "DimH", 0, "BoltHole", "MountPlate")
            AssertDropped(c, "DimG", 0, "Enclosure1")
            AssertDropped(c, "DimE", 0, "Hub1")
            ' D = 0.1 does not reach past G + 0.03 = 0.107724.
            AssertDropped(c, "DimD", 0.1, If(c.StartsWith("EDSXCS"), "LED", "Switch"))
            ' TG classes carry two extruded solids under DimC and SG classes one; the chosen array
            ' is passed straight in as the ParamArray.
            AssertDropped(c, "DimC", 0, If(c.EndsWith("TG"), {"ExtrudedSolid3", "ExtrudedSolid4"}, {"ExtrudedSolid2"}))
            ' ThruFeed = 0.1 is shorter than B + E = 0.14986.
            If c.Contains("_TF_") Then AssertDropped(c, "DimThruFeed", 0.1, "Hub2")
        Next
    End Sub

    <Fact>
    Public Sub EFS_Guards_DropTheirShapes()
        For Each c In EFS
            ' Each EFS guard is checked on its own here; no combined inputs and no exact list of
            ' remaining shapes are asserted.
            AssertDropped(c, "DimInDep", 0, "BodyBox1")
            ' Len = -0.05 makes both Len + HubH and Len + 2 HubH negative.
            AssertDropped(c, "DimLen", -0.05, "HubCylinder1")
            ' Bolt, MountBox and Surface are prefixes, so one failed guard must remove every
            ' numbered shape of that kind.
            AssertDropped(c, "DimMThk", 0, "Bolt")
            AssertDropped(c, "DimHubH", 0, "MountBox")
            AssertDropped(c, "DimSThk", 0, "Surface")
        Next
    End Sub

    ''' <summary>Shapes under each key prefix are there with the defaults and gone with the one input changed.</summary>
    Private Shared Sub AssertDropped(className As String, input As String, value As Double, ParamArray prefixes As String())
        ' The defaults and the changed input each get their own fresh placement, so the two lists
        ' never come from the same host.
        Dim before = Place(className).PhysicalOutputs().Select(Function(p) p.Key).ToList()
        Dim after = Place(className, New Dictionary(Of String, Double) From {{input, value}}).PhysicalOutputs().Select(Function(p) p.Key).ToList()
        For Each prefix In prefixes
            ' Only the listed prefixes are checked: shapes under other prefixes may appear or
            ' vanish without failing, and a prefix such as Hub1 also matches any longer key that
            ' starts with it.
            Assert.Contains(before, Function(k) k.StartsWith(prefix))
            Assert.DoesNotContain(after, Function(k) k.StartsWith(prefix))
        Next
    End Sub

End Class
