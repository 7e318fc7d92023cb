Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

''' <summary>
''' Each test places a fresh host through Place, so no state carries between tests. Port checks use
''' AssertAt and AssertNormal; shape extents use AssertSpan; built or dropped shapes use Has on
''' PhysicalOutputs keys.
''' </summary>
Public Class VMVLTests

    ''' <summary>
    ''' Runs once per class. All ten classes must keep their port with no local offset for the same
    ''' three asserts to hold.
    ''' </summary>
    <Theory>
    <InlineData("VMVLCeiling")>
    <InlineData("VMVLCeilingL")>
    <InlineData("VMVLConePendant")>
    <InlineData("VMVLConePendantL")>
    <InlineData("VMVLEM")>
    <InlineData("VMVLPendant")>
    <InlineData("VMVLPendantL")>
    <InlineData("VMVLStanAngled")>
    <InlineData("VMVLStanchion")>
    <InlineData("VMVLStanchionL")>
    Public Sub CablePort1_SitsAtTheOriginFacingDown(className As String)
        ' No local offset and a quarter turn about Y, which takes local X onto -Z.
        Dim host = Place(className)
        AssertAt(host, "CablePort1", 0, 0, 0)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        ' Place turns Nothing into an empty dictionary, so defaults apply. The port lands exactly
        ' on the translation (1, 2, 3), which holds only while its local offset stays zero.
        AssertAt(Place(className, Nothing, 1, 2, 3), "CablePort1", 1, 2, 3)
    End Sub

    ''' <summary>
    ''' Both wall classes share these expected numbers, so their default DimHToWall, DimHeadDia,
    ''' DimHatDep, DimArmWid and DimArmDep must stay equal.
    ''' </summary>
    <Theory>
    <InlineData("VMVLWall")>
    <InlineData("VMVLWallL")>
    Public Sub Wall_CablePorts_SitHalfwayAlongTheLowerArm(className As String)
        ' X = (DimHToWall - DimHeadDia / 2) * 0.75 / 2 = (0.225552 - 0.129286) * 0.375; port 1 at
        ' Z = DimHatDep, ports 2 and 3 at Y = ±DimArmWid / 2, Z = DimHatDep / 2 - (DimArmDep - DimHatDep) / 2.
        Dim host = Place(className)
        ' Worked: 0.225552 - 0.129286 = 0.096266, and 0.096266 * 0.375 = 0.03609975. Z is the
        ' default DimHatDep, 0.07112.
        AssertAt(host, "CablePort1", 0.03609975, 0, 0.07112)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        ' Y = 0.059309 implies a default DimArmWid of 0.118618. Z = 0.03556 - 0.023241 = 0.012319
        ' implies a default DimArmDep of 0.117602.
        AssertAt(host, "CablePort2", 0.03609975, 0.059309, 0.012319)
        ' Port 2 faces +Y; port 3's normal is not asserted.
        AssertNormal(host, "CablePort2", 0, 1, 0)
        AssertAt(host, "CablePort3", 0.03609975, -0.059309, 0.012319)
        ' DimHToWall = 0.3, DimHatDep = 0.08, at (1, 2, 3): X = 1 + 0.170714 * 0.375, Z = 3 + 0.08.
        AssertAt(Place(className, New Dictionary(Of String, Double) From {{"DimHToWall", 0.3}, {"DimHatDep", 0.08}}, 1, 2, 3),
                 "CablePort1", 1.06401775, 2, 3.08)
    End Sub

    ''' <summary>
    ''' Changes only arm inputs, so any move of port 1 or of the shared X would show that they leak
    ''' into the wrong coordinate.
    ''' </summary>
    <Theory>
    <InlineData("VMVLWall")>
    <InlineData("VMVLWallL")>
    Public Sub Wall_SidePorts_FollowTheArmWidthAndDepth_AndPort1DoesNot(className As String)
        ' DimArmWid = 0.2, DimArmDep = 0.15: Y = ±0.1, Z = 0.03556 - (0.15 - 0.07112) / 2 = -0.00388.
        Dim host = Place(className, New Dictionary(Of String, Double) From {{"DimArmWid", 0.2}, {"DimArmDep", 0.15}})
        ' Same as the default case: DimArmWid and DimArmDep must not reach port 1 or the X of any
        ' port.
        AssertAt(host, "CablePort1", 0.03609975, 0, 0.07112)
        AssertAt(host, "CablePort2", 0.03609975, 0.1, -0.00388)
        AssertAt(host, "CablePort3", 0.03609975, -0.1, -0.00388)
    End Sub

    <Fact>
    Public Sub TrunnionL_DatumAtTheOrigin_HatHangsBelowThePivot()
        ' Hat from Z = -(DimTBrDep + DimRotAxis) = -(0.127 + 0.0381) down by DimHatDep = 0.051562.
        Dim host = Place("VMVLTrunnionL")
        ' With no translation, the datum sits at the equipment origin.
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        ' Worked: -0.1651 - 0.051562 = -0.216662.
        AssertSpan(host, "Hat", 2, -0.216662, -0.1651)
        ' DimTBrDep = 0.15 at (1, 2, 3): the hat drops to -0.1881; the datum follows the placement.
        host = Place("VMVLTrunnionL", New Dictionary(Of String, Double) From {{"DimTBrDep", 0.15}}, 1, 2, 3)
        ' Only the datum checks the translation; the span below is read in the equipment's own
        ' axes.
        AssertAt(host, "DatumPoint1", 1, 2, 3)
        ' DimTBrDep = 0.15 gives -(0.15 + 0.0381) = -0.1881 for the top and -0.239662 for the
        ' bottom. The span ignores the (1, 2, 3) origin.
        AssertSpan(host, "Hat", 2, -0.239662, -0.1881)
    End Sub

    ''' <summary>
    ''' Rotating about the pivot must move the head shapes while the top bracket keeps its default Z
    ''' range.
    ''' </summary>
    <Fact>
    Public Sub TrunnionL_RotAngle_SwingsTheHeadAboutThePivot_NotTheTopBracket()
        ' A quarter turn about X at Z = -0.127 takes the hat's local -Z onto +Y: Y from DimRotAxis
        ' to DimRotAxis + DimHatDep, Z = -0.127 ± DimHeadDia / 2 = -0.127 ± 0.13716.
        Dim host = Place("VMVLTrunnionL", New Dictionary(Of String, Double) From {{"DimRotAngle", Math.PI / 2}})
        ' Worked: 0.0381 + 0.051562 = 0.089662.
        AssertSpan(host, "Hat", 1, 0.0381, 0.089662)
        ' Worked: -0.127 - 0.13716 = -0.26416 and -0.127 + 0.13716 = 0.01016.
        AssertSpan(host, "Hat", 2, -0.26416, 0.01016)
        ' TBox1 keeps Z from -DimRotAxis-independent -0.00635 to 0, proving the rotation skips the
        ' top bracket.
        AssertSpan(host, "TBox1", 2, -0.00635, 0)
    End Sub

    ''' <summary>
    ''' The top flat's X extent must track DimBrTh through the 1.5 DimBrTh term, not a fixed bend
    ''' position.
    ''' </summary>
    <Fact>
    Public Sub TrunnionL_TopFlat_EndsAtTheTopBendCentres_ForAnyThickness()
        ' DimBrTh = 0.01: the bends sit at X = ±(DimBrL / 2 - 0.00635 - 1.5 DimBrTh) = ±0.15645.
        Dim host = Place("VMVLTrunnionL", New Dictionary(Of String, Double) From {{"DimBrTh", 0.01}})
        ' Worked: 0.15645 + 0.015 + 0.00635 = 0.1778, so the default DimBrL is 0.3556.
        AssertSpan(host, "TBox1", 0, -0.15645, 0.15645)
    End Sub

    ''' <summary>
    ''' Rows give a kept value just above the cut-off and a dropped value at or below it. Shape keys
    ''' are comma-separated here, unlike the space-separated lists in the PLLA tests.
    ''' </summary>
    <Theory>
    <InlineData("VMVLCeiling", "DimHeadDep", 0.155, 0.154, "Housing")>
    <InlineData("VMVLCeilingL", "DimHeadDep", 0.138, 0.137, "Housing")>
    <InlineData("VMVLConePendant", "DimHeadDep", 0.274, 0.273, "Housing")>
    <InlineData("VMVLConePendantL", "DimHeadDep", 0.251, 0.25, "Housing")>
    <InlineData("VMVLPendant", "DimHeadDep", 0.153, 0.152, "Housing")>
    <InlineData("VMVLPendantL", "DimHeadDep", 0.138, 0.137, "Housing")>
    <InlineData("VMVLStanAngled", "DimHeadDep", 0.123, 0.122, "Housing")>
    <InlineData("VMVLStanchion", "DimHeadDep", 0.145, 0.144, "Housing")>
    <InlineData("VMVLStanchionL", "DimHeadDep", 0.13, 0.129, "Housing")>
    <InlineData("VMVLTrunnionL", "DimHeadDep", 0.138, 0.137, "Housing")>
    <InlineData("VMVLWall", "DimHeadDep", 0.193, 0.192, "Housing")>
    <InlineData("VMVLWallL", "DimHeadDep", 0.166, 0.165, "Housing")>
    <InlineData("VMVLCeiling", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLCeilingL", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLConePendant", "DimHatDep", 0.01, 0, "ConeTip,Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLConePendantL", "DimHatDep", 0.01, 0, "ConeTip,Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLPendant", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLPendantL", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLStanAngled", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLStanchion", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLStanchionL", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLTrunnionL", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLWall", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLWallL", "DimHatDep", 0.01, 0, "Hat,HatLower,Lumenaire1")>
    <InlineData("VMVLEM", "DimLDep", 0.01, 0, "Cylinder1,Cylinder2,Cylinder3,Cylinder4,Cylinder5")>
    <InlineData("VMVLStanchion", "DimHToPole", -0.03, -0.031, "Arm")>
    <InlineData("VMVLStanchionL", "DimHToPole", -0.03, -0.031, "Arm")>
    <InlineData("VMVLStanAngled", "DimLFLen", 0.23, 0.225, "Arm")>
    <InlineData("VMVLWall", "DimHToWall", 0.001, 0, "Arm")>
    <InlineData("VMVLWall", "DimHToWall", 0.13, 0.129, "ArmLower")>
    <InlineData("VMVLWallL", "DimHToWall", 0.001, 0, "Arm")>
    <InlineData("VMVLWallL", "DimHToWall", 0.13, 0.129, "ArmLower")>
    <InlineData("VMVLTrunnionL", "DimBrTh", 0.001, 0, "Box1,Cylinder1,Cylinder2,TBox1,TCylinder1,TCylinder2")>
    <InlineData("VMVLTrunnionL", "DimRotAxis", 0.0096, 0.0095, "Box2,Box3")>
    <InlineData("VMVLTrunnionL", "DimTBrDep", 0.0096, 0.0095, "TBox2,TBox3")>
    Public Sub Shape_IsBuiltOnlyWhileItsLengthIsPositive(className As String, input As String, kept As Double, dropped As Double, shapes As String)
        ' Each pair brackets where the shape's length reaches zero, e.g. Ceiling's housing at
        ' DimHeadDep = 3 * DimHatDep = 0.154686, StanAngled's arm at DimLFLen = 0.227456.
        Dim keptHost = Place(className, New Dictionary(Of String, Double) From {{input, kept}})
        ' Both hosts use defaults for every other input, so the threshold is measured against
        ' those defaults only.
        Dim droppedHost = Place(className, New Dictionary(Of String, Double) From {{input, dropped}})
        For Each shape In shapes.Split(","c)
            ' The shape name is passed as the failure message, so a failing row reports which key
            ' broke.
            Assert.True(Has(keptHost, shape), shape)
            Assert.False(Has(droppedHost, shape), shape)
        Next
    End Sub

End Class
