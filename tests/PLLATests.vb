Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

Public Class PLLATests

    <Fact>
    Public Sub PLLA_FMS_CablePorts_SitAtTheConduitEndsAndTheBracketDrop()
        ' CablePort1: X = DimLength/2, Z = -(DimHeight - DimCPHeight) - (DimFMHeight - DimHeight) = 0.08382 - 0.12319.
        Dim host = Place("PLLA_FMS")
        AssertAt(host, "CablePort1", 0.329438, 0, -0.03937)
        AssertNormal(host, "CablePort1", 1, 0, 0)
        AssertNormal(host, "CablePort2", -1, 0, 0)
        ' CablePort3: Z = -(DimFMHeight - DimHeight), normal up.
        AssertAt(host, "CablePort3", 0, 0, -0.010922)
        AssertNormal(host, "CablePort3", 0, 0, 1)
        ' DimLength = 0.8, DimFMHeight = 0.13, origin (1, 2, 3): Z1 = 3 + 0.08382 - 0.13, Z3 = 3 - (0.13 - 0.112268).
        host = Place("PLLA_FMS", Dims("DimLength", 0.8, "DimFMHeight", 0.13), 1, 2, 3)
        AssertAt(host, "CablePort1", 1.4, 2, 2.95382)
        AssertAt(host, "CablePort3", 1, 2, 2.982268)
    End Sub

    <Fact>
    Public Sub PLLA_OCS_CablePorts_SwivelAboutTheMountLine()
        ' r = (DimHeight - DimCPHeight) + d, d = (DimCMHeight - DimHeight)/2 = 0.027305, r = 0.055753.
        Dim host = Place("PLLA_OCS")
        AssertAt(host, "CablePort1", 0.329438, 0, -0.083058)
        AssertAt(host, "CablePort3", 0, 0, -0.05461)
        AssertNormal(host, "CablePort3", 0, 0, 1)
        ' Swivel a = pi/2: ports at (±L/2, r sin a, -d - r cos a) and (0, d sin a, -d - d cos a),
        ' port 3's normal (0, -sin a, cos a); DimLength = 0.8, origin (1, 2, 3).
        host = Place("PLLA_OCS", Dims("DimLength", 0.8, "DimSwivelAngle", Math.PI / 2), 1, 2, 3)
        AssertAt(host, "CablePort1", 1.4, 2.055753, 2.972695)
        AssertAt(host, "CablePort2", 0.6, 2.055753, 2.972695)
        AssertAt(host, "CablePort3", 1, 2.027305, 2.972695)
        AssertNormal(host, "CablePort3", 0, -1, 0)
    End Sub

    <Fact>
    Public Sub PLLA_OCW_CablePort3_FollowsTheTiltedBody()
        ' D = DimCMHeight - DimCPHeight = 0.121412, h = DimHeight - DimCPHeight = 0.028448.
        Dim host = Place("PLLA_OCW")
        AssertAt(host, "CablePort1", 0.329438, 0, -0.121412)
        AssertAt(host, "CablePort3", 0, 0, -0.092964)
        AssertNormal(host, "CablePort3", 0, 0, 1)
        ' Tilt t = pi/2, DimCMHeight = 0.3 (D = 0.21618), origin (1, 2, 3): port 1 stays on the
        ' pivot line; port 3 at (0, -h sin t, -D + h cos t), normal (0, -sin t, cos t).
        host = Place("PLLA_OCW", Dims("DimLEDRotAngle", Math.PI / 2, "DimCMHeight", 0.3), 1, 2, 3)
        AssertAt(host, "CablePort1", 1.329438, 2, 2.78382)
        AssertAt(host, "CablePort3", 1, 1.971552, 2.78382)
        AssertNormal(host, "CablePort3", 0, -1, 0)
    End Sub

    <Fact>
    Public Sub PLLA_PMK_CablePorts_HangBelowTheClamp()
        ' Z1 = -(DimHeight - DimCPHeight) - DimClampHeight = -0.028448 - 0.052324; Z3 = -DimClampHeight.
        Dim host = Place("PLLA_PMK")
        AssertAt(host, "CablePort1", 0.329438, 0, -0.080772)
        AssertAt(host, "CablePort3", 0, 0, -0.052324)
        AssertNormal(host, "CablePort3", 0, 0, 1)
        ' DimClampHeight = 0.06, DimLength = 0.8, origin (1, 2, 3).
        host = Place("PLLA_PMK", Dims("DimClampHeight", 0.06, "DimLength", 0.8), 1, 2, 3)
        AssertAt(host, "CablePort1", 1.4, 2, 2.911552)
        AssertAt(host, "CablePort3", 1, 2, 2.94)
    End Sub

    <Fact>
    Public Sub PLLA_PMS_CablePorts_SitAtTheConduitEndsAndTheTop()
        ' Z1 = -(DimHeight - DimCPHeight) = -0.028448; port 3 at the origin, normal up.
        Dim host = Place("PLLA_PMS")
        AssertAt(host, "CablePort1", 0.329438, 0, -0.028448)
        AssertAt(host, "CablePort3", 0, 0, 0)
        AssertNormal(host, "CablePort3", 0, 0, 1)
        ' DimHeight = 0.12, DimLength = 0.8, origin (1, 2, 3): Z1 = 3 - (0.12 - 0.08382).
        host = Place("PLLA_PMS", Dims("DimHeight", 0.12, "DimLength", 0.8), 1, 2, 3)
        AssertAt(host, "CablePort1", 1.4, 2, 2.96382)
        AssertAt(host, "CablePort3", 1, 2, 3)
    End Sub

    <Fact>
    Public Sub V65Base_CablePort1_AndTheBaseBox_FollowTheBaseInputs()
        ' Z = DimPlateT + DimBaseT/2 = 0.0127 + 0.0254; normal along -Y.
        Dim host = Place("V65Base")
        AssertAt(host, "CablePort1", 0, -0.1143, 0.0381)
        AssertNormal(host, "CablePort1", 0, -1, 0)
        ' DimBaseT = 0.1 and the plate's DimBPlateT = 0.02 each drive their own value: Z = 3 + 0.02 + 0.05.
        AssertAt(Place("V65Base", Dims("DimBaseT", 0.1, "DimBPlateT", 0.02), 1, 2, 3), "CablePort1", 1, 1.8857, 3.07)
        ' DimBaseW runs along X and DimBaseL along Y; the plate keeps DimPlateL/W = 0.3556.
        host = Place("V65Base", Dims("DimBaseL", 0.3, "DimBaseW", 0.2))
        AssertRange(host, "BaseBox", -0.1, 0.1, -0.15, 0.15, 0.0127, 0.0635)
        AssertRange(host, "Baseplate", -0.1778, 0.1778, -0.1778, 0.1778, 0, 0.0127)
    End Sub

    <Theory>
    <InlineData("V65HInclinedRail")>
    <InlineData("V65Wall")>
    Public Sub PoleFoot_CablePort1_SitsAtTheOrigin(className As String)
        ' Zero offset, a half turn about Y: the normal points down; the inputs don't move it.
        Dim host = Place(className)
        AssertAt(host, "CablePort1", 0, 0, 0)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        AssertAt(Place(className, Dims("DimBPLen", 2, "DimClOff1", 0.5), 1, 2, 3), "CablePort1", 1, 2, 3)
    End Sub

    <Fact>
    Public Sub V65HTubeRail_CablePort1_SitsBelowTheClamp()
        ' X = -DimClampL + DimBPDia/2 + 2 DimUBDia - DimTubeDia/2 = -0.1778 + 0.0254 + 0.02032 - 0.01905,
        ' Y = DimBPDia/2 + DimClampThk + DimClampW/2 = 0.0254 + 0.00508 + 0.0508, Z = -DimClOff1.
        Dim host = Place("V65HTubeRail")
        AssertAt(host, "CablePort1", -0.15113, 0.08128, -0.508)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        ' DimClampW = 0.12, DimClOff1 = 0.6, origin (1, 2, 3): Y = 2 + 0.0254 + 0.00508 + 0.06.
        AssertAt(Place("V65HTubeRail", Dims("DimClampW", 0.12, "DimClOff1", 0.6), 1, 2, 3), "CablePort1", 0.84887, 2.09048, 2.4)
    End Sub

    <Fact>
    Public Sub V65HUniversal_CablePort1_SitsAtThePoleFoot()
        ' (-DimBPDia/2, DimBPDia/2 + 2 DimUBDia - DimClampL + DimClampThk, -DimClOff1).
        Dim host = Place("V65HUniversal")
        AssertAt(host, "CablePort1", -0.0254, -0.127, -1.016)
        AssertNormal(host, "CablePort1", 0, 0, -1)
        ' DimClampL = 0.2, DimBPDia = 0.06, origin (1, 2, 3): Y = 2 + 0.03 + 0.02032 - 0.2 + 0.00508.
        AssertAt(Place("V65HUniversal", Dims("DimClampL", 0.2, "DimBPDia", 0.06), 1, 2, 3), "CablePort1", 0.97, 1.8554, 1.984)
    End Sub

    <Fact>
    Public Sub SSP_Datum_AndBox1()
        ' Box1: X 0 to C, Y ±B/2, Z -(D + A)/2 to -(D - A)/2.
        Dim host = Place("SSP")
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        AssertRange(host, "Box1", 0, 0.254, -0.3048, 0.3048, -0.781812, -0.019812)
        ' C = 0.3, A = 0.7, origin (1, 2, 3): Z -(0.801624 + 0.7)/2 to -(0.801624 - 0.7)/2.
        host = Place("SSP", Dims("C", 0.3, "A", 0.7), 1, 2, 3)
        AssertAt(host, "DatumPoint1", 1, 2, 3)
        AssertRange(host, "Box1", 0, 0.3, -0.3048, 0.3048, -0.750812, -0.050812)
    End Sub

    <Fact>
    Public Sub XDT_Datum_AndBox1()
        ' Box1: X -DimTfD to 0, Y ±0.4 DimTfW, Z 0.03125 DimTfH ± 0.40625 DimTfH.
        Dim host = Place("XDT")
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        AssertRange(host, "Box1", -0.21082, 0, -0.16256, 0.16256, -0.127635, 0.1489075)
        ' DimTfH = 0.4, DimTfD = 0.3, origin (1, 2, 3): Z -0.375 * 0.4 to 0.4375 * 0.4.
        host = Place("XDT", Dims("DimTfH", 0.4, "DimTfD", 0.3), 1, 2, 3)
        AssertAt(host, "DatumPoint1", 1, 2, 3)
        AssertRange(host, "Box1", -0.3, 0, -0.16256, 0.16256, -0.15, 0.175)
    End Sub

    <Fact>
    Public Sub XTT_Datum_AndBox1()
        ' Box1: X -0.95 DimTfD to 0, Y ±0.4 DimTfW, Z ±0.4 DimTfH.
        Dim host = Place("XTT")
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        AssertRange(host, "Box1", -0.2203069, 0, -0.1334008, 0.1334008, -0.1359408, 0.1359408)
        ' DimTfW = 0.5, DimTfD = 0.4, origin (1, 2, 3).
        host = Place("XTT", Dims("DimTfW", 0.5, "DimTfD", 0.4), 1, 2, 3)
        AssertAt(host, "DatumPoint1", 1, 2, 3)
        AssertRange(host, "Box1", -0.38, 0, -0.2, 0.2, -0.1359408, 0.1359408)
    End Sub

    ''' <summary>Setting the input to 0 drops exactly the shapes its guard covers.</summary>
    <Theory>
    <InlineData("PLLA_FMS", "DimBMGap1", "BracketBendA BracketBendB")>
    <InlineData("PLLA_FMS", "DimBracketThk", "BracketPlateA1 BracketPlateA2 BracketPlateB1 BracketPlateB2")>
    <InlineData("PLLA_FMS", "DimHeight", "LEDBody1 LEDBody2 LEDCover1")>
    <InlineData("PLLA_OCS", "DimBracketThk", "BracketChamPlateA BracketPlateA BracketChamPlateB BracketPlateB CMChamPlateA CMPlateA CMChamPlateB CMPlateB")>
    <InlineData("PLLA_OCS", "DimHeight", "LEDBody1 LEDBody2 LEDCover1")>
    <InlineData("PLLA_OCW", "DimBracketThk", "BoltholeA ChamPlateA ChamPlateA2 CircPlateA MountPlateA2 BoltholeB ChamPlateB ChamPlateB2 CircPlateB MountPlateB2")>
    <InlineData("PLLA_OCW", "DimBracketMtGap", "MountPlateA1 MountPlateB1")>
    <InlineData("PLLA_OCW", "DimHeight", "LEDBody1 LEDBody2 LEDCover1")>
    <InlineData("PLLA_PMK", "DimBracketThk", "BotClampPlateA1 BotClampPlateA2 BotClampPlateB1 BotClampPlateB2 BracketPlateA1 BracketPlateA2 BracketPlateB1 BracketPlateB2 TopClampPlateA1 TopClampPlateA2 TopClampPlateB1 TopClampPlateB2")>
    <InlineData("PLLA_PMK", "DimClampHeight", "BotClampPlateA3 BotClampPlateA4 BotClampPlateB3 BotClampPlateB4 BracketPlateA3 BracketPlateA4 BracketPlateB3 BracketPlateB4")>
    <InlineData("PLLA_PMK", "DimHeight", "LEDBody1 LEDBody2 LEDCover1")>
    <InlineData("PLLA_PMS", "DimHeight", "LEDBody1 LEDBody2 LEDCover1")>
    <InlineData("V65Base", "DimAPLen", "AdjustablePole")>
    <InlineData("V65Base", "DimBPLen", "BottomPole")>
    <InlineData("V65Base", "DimBaseT", "BaseBox")>
    <InlineData("V65Base", "DimBPlateT", "Baseplate")>
    <InlineData("V65Base", "DimTHatDep", "Hat")>
    <InlineData("V65Base", "DimTopHat", "ArmLower Arm Hat HingeUpper1 HingeUpper2")>
    <InlineData("V65HInclinedRail", "DimClampThk", "HexNut1 HexNut2 HexNut3 HexNut4")>
    <InlineData("V65HInclinedRail", "DimClampL", "MountPlateLong1 MountPlateShort1 MountPlateLong2 MountPlateShort2")>
    <InlineData("V65HInclinedRail", "DimClampW", "MountPlateWidth1 MountPlateWidth2")>
    <InlineData("V65HInclinedRail", "DimTopHat", "ArmLower Arm Hat HingeUpper1 HingeUpper2")>
    <InlineData("V65HTubeRail", "DimClampThk", "HexNut1 HexNut2 HexNut5 HexNut6 HexNut3 HexNut4 HexNut7 HexNut8")>
    <InlineData("V65HTubeRail", "DimClampL", "MountPlateLength1 MountPlateLength2")>
    <InlineData("V65HTubeRail", "DimClampW", "MountPlateWidth1 MountPlateWidth2")>
    <InlineData("V65HTubeRail", "DimTopHat", "ArmLower Arm Hat HingeUpper1 HingeUpper2")>
    <InlineData("V65HUniversal", "DimClampThk", "HexNut1 HexNut2 HexNut3 HexNut4")>
    <InlineData("V65HUniversal", "DimClampL", "MountPlateLength1 MountPlateLength2")>
    <InlineData("V65HUniversal", "DimClampW", "MountPlateWidth1 MountPlateWidth2")>
    <InlineData("V65HUniversal", "DimTopHat", "ArmLower Arm Hat HingeUpper1 HingeUpper2")>
    <InlineData("V65Wall", "DimClampThk", "HexNut1 HexNut2 HexNut3 HexNut4")>
    <InlineData("V65Wall", "DimClampL", "MountPlateLength1 MountPlateLength2 MountPlateLength3 MountPlateLength4")>
    <InlineData("V65Wall", "DimClampW", "MountPlateWidth1 MountPlateWidth2")>
    <InlineData("V65Wall", "DimTopHat", "ArmLower Arm Hat HingeUpper1 HingeUpper2")>
    <InlineData("SSP", "C", "Box1 Cylinder1")>
    <InlineData("XDT", "DimTfD", "Leg1 Leg2 Leg3 Leg4 Leg5 Leg6 Box1")>
    <InlineData("XDT", "DimTfW", "Box10 Box11 Box2 Box3 Box4 Box9")>
    <InlineData("XDT", "DimTfH", "Box12 Box5")>
    <InlineData("XTT", "DimTfD", "Box1 Box2 Box3")>
    <InlineData("XTT", "DimTfW", "Box5 Box7")>
    <InlineData("XTT", "DimTfH", "Box10 Box11 Box4 Box6 Box8 Box9")>
    Public Sub Guard_DropsItsShapes(className As String, input As String, dropped As String)
        Dim all = Shapes(className, Dims())
        Dim gone = dropped.Split(" "c)
        Assert.All(gone, Sub(k) Assert.Contains(k, all))
        Assert.Equal(all.Where(Function(k) Not gone.Contains(k)), Shapes(className, Dims(input, 0)))
    End Sub

    ''' <summary>Inputs from name, value pairs.</summary>
    Private Shared Function Dims(ParamArray pairs As Object()) As Dictionary(Of String, Double)
        Dim inputs As New Dictionary(Of String, Double)
        For i = 0 To pairs.Length - 1 Step 2
            inputs(CStr(pairs(i))) = CDbl(pairs(i + 1))
        Next
        Return inputs
    End Function

    Private Shared Function Shapes(className As String, inputs As IDictionary(Of String, Double)) As List(Of String)
        Return Place(className, inputs).PhysicalOutputs().Select(Function(o) o.Key).ToList()
    End Function

End Class
