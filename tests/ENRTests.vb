Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

''' <summary>
''' Covers the ENR, ENRV, EIB, EID, EIDF and EJB classes: port and box positions with the defaults,
''' after changing inputs on a live host, and at a moved origin, plus which shapes each zeroed input
''' removes.
''' </summary>
Public Class ENRTests

    ''' <summary>
    ''' thruFeed says whether there is a CablePort2 to check; in ENR both port Z values come from
    ''' DimENR_TH alone, and Y from DimENR_HU.
    ''' </summary>
    <Theory>
    <InlineData("ENRDeadEndSingleG", False)>
    <InlineData("ENRDeadEndTwoG", False)>
    <InlineData("ENRThruFeedSingleG", True)>
    <InlineData("ENRThruFeedTwoG", True)>
    Public Sub ENR_CablePorts_SitAtTheHubEnds(className As String, thruFeed As Boolean)
        ' Y = -HU/2 = -0.0127/2; Z = -(H/2 + (TH - H)/2) = -TH/2 = -0.17145/2, CablePort2 at +TH/2;
        ' the quarter turn about Y sends both normals along -Z.
        Dim host = Place(className)
        ' X stays 0 for every ENR port in this theory, with the defaults HU = 0.0127 and TH =
        ' 0.17145.
        AssertAt(host, "CablePort1", 0, -0.00635, -0.085725)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        ' DeadEnd rows never ask about CablePort2, so this theory neither requires nor forbids it
        ' there.
        If thruFeed Then AssertAt(host, "CablePort2", 0, -0.00635, 0.085725)
        If thruFeed Then AssertNormal(host, "CablePort2", 0, 0, -1)
        ' TH = 0.2, HU = 0.02: Z = -/+0.1, Y = -0.01.
        Dim inputs As New Dictionary(Of String, Double) From {{"DimENR_TH", 0.2}, {"DimENR_HU", 0.02}}
        ' The same host is changed in place rather than placed again, which also checks that its
        ' assembly outputs are kept and not rebuilt.
        Reevaluate(host, inputs)
        ' TH = 0.2 halves to 0.1 and HU = 0.02 to 0.01; X is still 0.
        AssertAt(host, "CablePort1", 0, -0.01, -0.1)
        If thruFeed Then AssertAt(host, "CablePort2", 0, -0.01, 0.1)
        ' The same inputs with the origin at (1, 2, 3).
        host = Place(className, inputs, 1, 2, 3)
        ' Each coordinate is the origin plus the local offset: (1 + 0, 2 - 0.01, 3 - 0.1).
        AssertAt(host, "CablePort1", 1, 1.99, 2.9)
        If thruFeed Then AssertAt(host, "CablePort2", 1, 1.99, 3.1)
    End Sub

    ''' <summary>
    ''' ENRV ports depend on H and HB rather than TH, so this theory changes different inputs from
    ''' the ENR one above.
    ''' </summary>
    <Theory>
    <InlineData("ENRVDeadEndSingleG", False)>
    <InlineData("ENRVDeadEndTwoG", False)>
    <InlineData("ENRVThruFeedSingleG", True)>
    <InlineData("ENRVThruFeedTwoG", True)>
    Public Sub ENRV_CablePorts_SitOneHubLengthPastTheEnclosure(className As String, thruFeed As Boolean)
        ' Z = -(H/2 + (HB - H) * 1.04) = -(0.12938125/2 + 0.01984375 * 1.04), CablePort2 at +; TH plays no part.
        Dim host = Place(className)
        ' The default HB is H + 0.01984375 = 0.149225, so 0.01984375 * 1.04 = 0.0206375 and
        ' 0.064690625 + 0.0206375 = 0.085328125.
        AssertAt(host, "CablePort1", 0, -0.00635, -0.085328125)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        If thruFeed Then AssertAt(host, "CablePort2", 0, -0.00635, 0.085328125)
        If thruFeed Then AssertNormal(host, "CablePort2", 0, 0, -1)
        ' H = 0.14, HB = 0.16: Z = -/+(0.07 + 0.02 * 1.04) = -/+0.0908.
        Dim inputs As New Dictionary(Of String, Double) From {{"DimENR_H", 0.14}, {"DimENR_HB", 0.16}}
        ' Only H and HB change, so Y keeps -0.00635 from the default HU.
        Reevaluate(host, inputs)
        AssertAt(host, "CablePort1", 0, -0.00635, -0.0908)
        If thruFeed Then AssertAt(host, "CablePort2", 0, -0.00635, 0.0908)
        host = Place(className, inputs, 1, 2, 3)
        ' 2 - 0.00635 = 1.99365 and 3 - 0.0908 = 2.9092.
        AssertAt(host, "CablePort1", 1, 1.99365, 2.9092)
        If thruFeed Then AssertAt(host, "CablePort2", 1, 1.99365, 3.0908)
    End Sub

    ''' <summary>
    ''' The input names come in as data because EIB calls these two dimensions DimFF and DimBB while
    ''' EID_AB calls them DimF and DimE; the expected positions are the same for both.
    ''' </summary>
    <Theory>
    <InlineData("EIB", "DimFF", "DimBB")>
    <InlineData("EID_AB", "DimF", "DimE")>
    Public Sub EIB_EID_AB_CablePorts_SitAtTheConduitEnds(className As String, f As String, e As String)
        ' X = -F = -0.06985; Z = +/-0.825 * E / 2 = +/-0.4125 * 0.316738; both normals along -Z.
        Dim host = Place(className)
        ' The ports sit symmetrically at ±0.4125 E, unlike the EID_CD and EIDF classes below,
        ' where port 1 sits nearer the centre.
        AssertAt(host, "CablePort1", -0.06985, 0, 0.130654425)
        AssertAt(host, "CablePort2", -0.06985, 0, -0.130654425)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        AssertNormal(host, "CablePort2", 0, 0, -1)
        ' F = 0.1, E = 0.4: Z = +/-0.165.
        Dim inputs As New Dictionary(Of String, Double) From {{f, 0.1}, {e, 0.4}}
        Reevaluate(host, inputs)
        ' 0.4125 * 0.4 = 0.165, and X = -F = -0.1.
        AssertAt(host, "CablePort1", -0.1, 0, 0.165)
        AssertAt(host, "CablePort2", -0.1, 0, -0.165)
        host = Place(className, inputs, 1, 2, 3)
        AssertAt(host, "CablePort1", 0.9, 2, 3.165)
        ' 3 - 0.165 = 2.835 and 1 - 0.1 = 0.9.
        AssertAt(host, "CablePort2", 0.9, 2, 2.835)
    End Sub

    ''' <summary>
    ''' x, z1 and z2 are the default positions for each class; the changed-input checks are the same
    ''' for all three rows because they set F and E outright.
    ''' </summary>
    <Theory>
    <InlineData("EID_CD", -0.127, 0.3458464, -0.373888)>
    <InlineData("EIDF_AB", -0.0889, 0.172335825, -0.186309)>
    <InlineData("EIDF_CD", -0.0889, 0.273834225, -0.296037)>
    Public Sub EID_EIDF_CablePorts_SitAtTheUnevenConduitEnds(className As String, x As Double, z1 As Double, z2 As Double)
        ' X = -F; CablePort1 at Z = 0.925 * E / 2, CablePort2 at Z = -E / 2 (E = 0.747776, 0.372618, 0.592074).
        Dim host = Place(className)
        ' For EID_CD, 0.925 * 0.747776 / 2 = 0.3458464 and -0.747776 / 2 = -0.373888, so port 1
        ' sits 7.5% of half E nearer the centre than port 2.
        AssertAt(host, "CablePort1", x, 0, z1)
        AssertAt(host, "CablePort2", x, 0, z2)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        AssertNormal(host, "CablePort2", 0, 0, -1)
        ' F = 0.1, E = 0.4: Z = 0.185 and -0.2.
        Dim inputs As New Dictionary(Of String, Double) From {{"DimF", 0.1}, {"DimE", 0.4}}
        Reevaluate(host, inputs)
        ' 0.925 * 0.4 / 2 = 0.185 and -0.4 / 2 = -0.2.
        AssertAt(host, "CablePort1", -0.1, 0, 0.185)
        AssertAt(host, "CablePort2", -0.1, 0, -0.2)
        host = Place(className, inputs, 1, 2, 3)
        AssertAt(host, "CablePort1", 0.9, 2, 3.185)
        AssertAt(host, "CablePort2", 0.9, 2, 2.8)
    End Sub

    ''' <summary>
    ''' x0 and x1 bound EnclosureBox1 in X with the defaults, y and z are its half extents in Y and
    ''' Z, and changedX0 and changedX1 are the X bounds after DimXX = 0.3; y stays the same because
    ''' DimBB is never changed.
    ''' </summary>
    <Theory>
    <InlineData("EJB_C", -0.19891375, -0.177165, 0.190896875, 0.165496875, -0.273175, -0.243175)>
    <InlineData("EJB_D", -0.1400175, -0.1089025, 0.131365625, 0.105965625, -0.27, -0.21)>
    <InlineData("EJB_E", -0.365125, -0.2746375, 0.3683, 0.84455, -0.303175, -0.228175)>
    Public Sub EJB_Datum_AtTheOrigin_EnclosureBox1_AtTheBack(className As String, x0 As Double, x1 As Double, y As Double, z As Double,
                                                              changedX0 As Double, changedX1 As Double)
        ' EnclosureBox1 spans BB by AA about the X axis. In X: C from -(0.9 XX + Thk) to -(0.8 XX + Thk),
        ' D from -0.9 XX to -0.7 XX, E from -(XX + Thk) to -(0.75 XX + Thk).
        Dim host = Place(className)
        ' DatumPoint1 sits at the placement origin whatever the inputs.
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        ' For EJB_C, x1 - x0 = 0.02174875 = 0.1 XX gives XX = 0.2174875, and then 0.9 XX + Thk =
        ' 0.19891375 gives a default Thk of 0.003175.
        AssertRange(host, "EnclosureBox1", x0, x1, -y, y, -z, z)
        ' XX = 0.3, AA = 0.4.
        Dim inputs As New Dictionary(Of String, Double) From {{"DimXX", 0.3}, {"DimAA", 0.4}}
        Reevaluate(host, inputs)
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        ' With XX = 0.3 the EJB_C bounds become -(0.27 + 0.003175) = -0.273175 and -(0.24 +
        ' 0.003175) = -0.243175, and AA = 0.4 puts Z between -0.2 and 0.2.
        AssertRange(host, "EnclosureBox1", changedX0, changedX1, -y, y, -0.2, 0.2)
        ' The placement moves the datum; the shapes stay in the equipment's axes.
        host = Place(className, inputs, 1, 2, 3)
        AssertAt(host, "DatumPoint1", 1, 2, 3)
        AssertRange(host, "EnclosureBox1", changedX0, changedX1, -y, y, -0.2, 0.2)
    End Sub

    ''' <summary>Setting the input to 0 fails the guards that test it: exactly the listed shapes are left out.</summary>
    <Theory>
    <InlineData("ENRDeadEndSingleG", "DimENR_A", "Body,BoltPlacement,BoltPlacement2,Support,Hinge")>
    <InlineData("ENRDeadEndSingleG", "DimENR_L", "Bolt,Bolt2,Bolt3,Bolt4,Bolt5,Bolt6")>
    <InlineData("ENRDeadEndSingleG", "DimENR_TH", "Filter")>
    <InlineData("ENRDeadEndSingleG", "DimENR_HB", "Body2,Cap")>
    <InlineData("ENRThruFeedSingleG", "DimENR_A", "Body,BoltPlacement,BoltPlacement2,Support,Hinge")>
    <InlineData("ENRThruFeedSingleG", "DimENR_L", "Bolt,Bolt2,Bolt3,Bolt4,Bolt5,Bolt6")>
    <InlineData("ENRThruFeedSingleG", "DimENR_TH", "Filter")>
    <InlineData("ENRThruFeedSingleG", "DimENR_HB", "Body2,Cap")>
    <InlineData("ENRDeadEndTwoG", "DimENR_A", "Body")>
    <InlineData("ENRDeadEndTwoG", "DimENR_BW", "BoltPlacement,BoltPlacement2,Support,Hinge,Support2,Hinge2")>
    <InlineData("ENRDeadEndTwoG", "DimENR_L", "Bolt,Bolt2,Bolt3,Bolt4,Bolt5,Bolt6,Bolt7,Bolt8,Bolt9,Bolt10")>
    <InlineData("ENRDeadEndTwoG", "DimENR_TH", "Hub")>
    <InlineData("ENRDeadEndTwoG", "DimENR_HB", "Body2,Cap,Body3,Cap2")>
    <InlineData("ENRThruFeedTwoG", "DimENR_A", "Body")>
    <InlineData("ENRThruFeedTwoG", "DimENR_BW", "BoltPlacement,BoltPlacement2,Support,Hinge,Support2,Hinge2")>
    <InlineData("ENRThruFeedTwoG", "DimENR_L", "Bolt,Bolt2,Bolt3,Bolt4,Bolt5,Bolt6,Bolt7,Bolt8,Bolt9,Bolt10")>
    <InlineData("ENRThruFeedTwoG", "DimENR_TH", "Hub")>
    <InlineData("ENRThruFeedTwoG", "DimENR_HB", "Body2,Cap,Body3,Cap2")>
    <InlineData("ENRVDeadEndSingleG", "DimEBBR_A", "Body,Body2,BoltPlacement,BoltPlacement2,Support,Cap,CapCover,Hinge,Support2")>
    <InlineData("ENRVDeadEndSingleG", "DimENR_L", "Bolt,Bolt2")>
    <InlineData("ENRVDeadEndSingleG", "DimENR_BD", "Bolt3,Bolt4,Bolt5,Bolt6")>
    <InlineData("ENRVDeadEndSingleG", "DimENR_HB", "Hub")>
    <InlineData("ENRVThruFeedSingleG", "DimENR_A", "Body,Body2,BoltPlacement,BoltPlacement2,Support,Cap,CapCover,Hinge,Support2")>
    <InlineData("ENRVThruFeedSingleG", "DimENR_L", "Bolt,Bolt2")>
    <InlineData("ENRVThruFeedSingleG", "DimENR_BD", "Bolt3,Bolt4,Bolt5,Bolt6")>
    <InlineData("ENRVThruFeedSingleG", "DimENR_HB", "Hub")>
    <InlineData("ENRVDeadEndTwoG", "DimENR_A", "Body")>
    <InlineData("ENRVDeadEndTwoG", "DimENR_CBW", "BoltPlacement,BoltPlacement2,Body2,Support,Cap,CapCover,Hinge,Support2,Body3,Support4,Cap2,CapCover2,Hinge2,Support3")>
    <InlineData("ENRVDeadEndTwoG", "DimENR_L", "Bolt,Bolt2")>
    <InlineData("ENRVDeadEndTwoG", "DimENR_BD", "Bolt3,Bolt4,Bolt5,Bolt6,Bolt7,Bolt8,Bolt9,Bolt10")>
    <InlineData("ENRVDeadEndTwoG", "DimENR_HB", "Hub")>
    <InlineData("ENRVThruFeedTwoG", "DimENR_A", "Body")>
    <InlineData("ENRVThruFeedTwoG", "DimENR_CBW", "BoltPlacement,BoltPlacement2,Body2,Support,Cap,CapCover,Hinge,Support2,Body3,Support4,Cap2,CapCover2,Hinge2,Support3")>
    <InlineData("ENRVThruFeedTwoG", "DimENR_L", "Bolt,Bolt2")>
    <InlineData("ENRVThruFeedTwoG", "DimENR_BD", "Bolt3,Bolt4,Bolt5,Bolt6,Bolt7,Bolt8,Bolt9,Bolt10")>
    <InlineData("ENRVThruFeedTwoG", "DimENR_HB", "Hub")>
    <InlineData("EJB_C", "DimXX", "EnclosureBox1,EnclosureBox2,EnclosureBox3")>
    <InlineData("EJB_C", "DimAA", "M1Box1,M2Box1,M3Box1,M4Box1")>
    <InlineData("EJB_C", "DimWW", "M1Box2,M1Box3,M2Box2,M2Box3,M3Box2,M3Box3,M4Box2,M4Box3")>
    <InlineData("EJB_C", "DimThk", "PlateBox1,PlateBox2,PlateBox3")>
    <InlineData("EJB_D", "DimXX", "EnclosureBox1,EnclosureBox2,Fix1Cylinder1,Fix1Cylinder2,Fix1Cylinder3,Fix1Cylinder4,Fix2Cylinder1,Fix2Cylinder2,Fix2Cylinder3,Fix2Cylinder4,Fix3Cylinder1,Fix3Cylinder2,Fix3Cylinder3,Fix4Cylinder1,Fix4Cylinder2,Fix4Cylinder3")>
    <InlineData("EJB_D", "DimAA", "Fix1Box1,Fix2Box1,Fix3Box1,Fix4Box1")>
    <InlineData("EJB_E", "DimXX", "EnclosureBox1,EnclosureBox2,Mount1Cylinder1,Mount2Cylinder1,Mount3Cylinder1,Mount4Cylinder1")>
    <InlineData("EJB_E", "DimAA", "Mount1Box1,Mount2Box1,Mount3Box1,Mount4Box1")>
    <InlineData("EJB_E", "DimThk", "PlateBox1")>
    <InlineData("EIB", "DimZZ", "BodyBox2,BodyBox3,BodyBox4,ff,Bolt1,Bolt2,Bolt3,Bolt4,MountCylinder1,MountCylinder2,MountCylinder3,MountCylinder4,SwitchCylinder1")>
    <InlineData("EIB", "DimBB", "ConduitCylinder1")>
    <InlineData("EIB", "DimXX", "MountBox1,MountBox2,MountBox3,MountBox4")>
    <InlineData("EIB", "DimAA", "SwitchBox1")>
    <InlineData("EID_AB", "DimA", "BodyBox1,BodyBox2,BodyBox3,BodyBox4,Bolt1,Bolt2,Bolt3,Bolt4,MountCylinder1,MountCylinder2,MountCylinder3,MountCylinder4,SwitchCylinder1")>
    <InlineData("EID_AB", "DimE", "ConduitCylinder1")>
    <InlineData("EID_AB", "DimD", "MountBox1,MountBox2,MountBox3,MountBox4")>
    <InlineData("EID_AB", "DimC", "SwitchBox1")>
    <InlineData("EID_CD", "DimA", "BodyBox1,BodyBox2,BodyBox3,BodyBox4,Bolt1,Bolt2,Bolt3,Bolt4,MountCylinder1,MountCylinder2,MountCylinder3,MountCylinder4,SwitchCylinder1")>
    <InlineData("EID_CD", "DimE", "ConduitCylinder1")>
    <InlineData("EID_CD", "DimB", "MountBox1,MountBox2,MountBox3,MountBox4")>
    <InlineData("EID_CD", "DimC", "SwitchBox1")>
    <InlineData("EIDF_AB", "DimA", "BodyBox1,BodyBox2,BodyBox3,BodyBox4,Bolt1,Bolt2,Bolt3,Bolt4,MountCylinder1,MountCylinder2,MountCylinder3,MountCylinder4,SwitchCylinder1")>
    <InlineData("EIDF_AB", "DimE", "ConduitCylinder1")>
    <InlineData("EIDF_AB", "DimD", "MountBox1,MountBox2,MountBox3,MountBox4")>
    <InlineData("EIDF_AB", "DimC", "SwitchBox1")>
    <InlineData("EIDF_CD", "DimA", "BodyBox1,BodyBox2,BodyBox3,BodyBox4,Bolt1,Bolt2,Bolt3,Bolt4,MountCylinder1,MountCylinder2,MountCylinder3,MountCylinder4,SwitchCylinder1")>
    <InlineData("EIDF_CD", "DimE", "ConduitCylinder1")>
    <InlineData("EIDF_CD", "DimB", "MountBox1,MountBox2,MountBox3,MountBox4")>
    <InlineData("EIDF_CD", "DimC", "SwitchBox1")>
    Public Sub Guards_DropTheirShapes(className As String, inputName As String, dropped As String)
        ' Each row lists the shapes that a zeroed input removes, separated by bare commas with no
        ' spaces, because Split keeps any spaces inside the keys.
        Dim all = ShapeKeys(Place(className))
        Dim kept = ShapeKeys(Place(className, New Dictionary(Of String, Double) From {{inputName, 0}}))
        ' Both sides are sorted and Except yields distinct keys, so row order does not matter, but
        ' every listed shape must vanish and no unlisted shape may.
        Assert.Equal(dropped.Split(","c).OrderBy(Function(k) k), all.Except(kept).OrderBy(Function(k) k))
        ' A zeroed input may only remove shapes; any key found only in the changed placement fails
        ' here.
        Assert.Empty(kept.Except(all))
    End Sub

    ''' <summary>Sets inputs and evaluates again: the assembly outputs stay the same objects.</summary>
    Private Shared Sub Reevaluate(host As SymbolHost, inputs As Dictionary(Of String, Double))
        ' ToList captures the output objects before the inputs change; a lazy query here would run
        ' again after Evaluate and compare the new objects with themselves.
        Dim before = host.AssemblyOutputNames().Select(Function(n) host.AssemblyOutput(n).Output).ToList()
        For Each change In inputs
            ' All the inputs are set first, and the host is evaluated once afterwards.
            host.SetInput(change.Key, change.Value)
        Next
        host.Evaluate()
        ' The outputs are compared element by element in AssemblyOutputNames order, so both the
        ' objects and their order must survive Evaluate.
        Assert.Equal(before, host.AssemblyOutputNames().Select(Function(n) host.AssemblyOutput(n).Output))
    End Sub

    Private Shared Function ShapeKeys(host As SymbolHost) As List(Of String)
        ' Only keys are collected; positions are left to AssertAt and AssertRange.
        Return host.PhysicalOutputs().Select(Function(p) p.Key).ToList()
    End Function

End Class
