Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

Public Class ACETests

    <Fact>
    Public Sub ACE1_CablePort3_SitsUnderTheBody()
        ' (E1, -C1, -(DH / 1.15) / 2) = (0.17145, -0.1016, -0.751332 / 2.3), facing down.
        Dim host = Place("ACE1")
        AssertPort(host, "CablePort3", 0.17145, -0.1016, -0.326666087, 0, 0, -1)
        ' E1 = 0.2, DH = 0.92.
        AssertMoves(host, "CablePort3", "DimGenE1", 0.2, "DimDH", 0.92, 0.2, -0.1016, -0.4)
        AssertAt(Place("ACE1", Nothing, 1, 2, 3), "CablePort3", 1.17145, 1.8984, 2.673333913)
    End Sub

    <Fact>
    Public Sub ACE3_CablePort2_SitsOnTheBodySide()
        ' (DW / 1.15 / 2, -A1, -C1) = (0.7493 / 2.3, -0.1651, -0.5715), facing +X.
        Dim host = Place("ACE3")
        AssertPort(host, "CablePort2", 0.325782609, -0.1651, -0.5715, 1, 0, 0)
        ' DW = 0.92, C1 = 0.6.
        AssertMoves(host, "CablePort2", "DimDW", 0.92, "DimGenC1", 0.6, 0.4, -0.1651, -0.6)
        AssertAt(Place("ACE3", Nothing, 1, 2, 3), "CablePort2", 1.325782609, 1.8349, 2.4285)
    End Sub

    <Fact>
    Public Sub CMPVHub_CablePort1_SitsOnTheSocketFace()
        ' (0.1 Thk - 0.4 Thk, PortHOffset, 0.285 W) = (-0.3 * 0.253492, 0.046736, 0.285 * 0.325882).
        Dim host = Place("CMPVHub")
        AssertPort(host, "CablePort1", -0.0760476, 0.046736, 0.09287637, 1, 0, 0)
        ' Thk = 0.3, W = 0.4.
        AssertMoves(host, "CablePort1", "DimThk", 0.3, "DimW", 0.4, -0.09, 0.046736, 0.114)
        AssertAt(Place("CMPVHub", Nothing, 1, 2, 3), "CablePort1", 0.9239524, 2.046736, 3.09287637)
    End Sub

    <Fact>
    Public Sub CMPVHub_CablePort1_TurnsWithTheLampAboutItsPivot()
        ' A quarter turn about Y at (-0.4 Thk, 0, 0) takes (0.1 Thk, y, 0.285 W) to
        ' (-0.4 Thk + 0.285 W, y, -0.1 Thk) = (-0.1013968 + 0.09287637, 0.046736, -0.0253492).
        Dim host = Place("CMPVHub", New Dictionary(Of String, Double) From {{"DimRotAngle", Math.PI / 2}})
        AssertPort(host, "CablePort1", -0.00852043, 0.046736, -0.0253492, 0, 0, -1)
    End Sub

    <Fact>
    Public Sub CMPVWall_CablePort1_SitsOnTheSocketFace()
        ' (0.1 Thk - 0.2625 Thk, PortHOffset, 0.285 W) = (-0.1625 * 0.253492, 0.046736, 0.285 * 0.325882).
        Dim host = Place("CMPVWall")
        AssertPort(host, "CablePort1", -0.04119245, 0.046736, 0.09287637, 1, 0, 0)
        ' Thk = 0.4, PortHOffset = 0.06.
        AssertMoves(host, "CablePort1", "DimThk", 0.4, "DimPortHOffset", 0.06, -0.065, 0.06, 0.09287637)
        AssertAt(Place("CMPVWall", Nothing, 1, 2, 3), "CablePort1", 0.95880755, 2.046736, 3.09287637)
    End Sub

    <Fact>
    Public Sub CMPVYoke_CablePort1_SitsOnTheSocketFace()
        ' LED origin (-0.45 Thk, 0, -0.2 W) plus (0.1 Thk, PortHOffset, 0.285 W):
        ' (-0.35 * 0.253492, 0.046736, 0.085 * 0.325882).
        Dim host = Place("CMPVYoke")
        AssertPort(host, "CablePort1", -0.0887222, 0.046736, 0.02769997, 1, 0, 0)
        ' Thk = 0.2, W = 0.4.
        AssertMoves(host, "CablePort1", "DimThk", 0.2, "DimW", 0.4, -0.07, 0.046736, 0.034)
        AssertAt(Place("CMPVYoke", Nothing, 1, 2, 3), "CablePort1", 0.9112778, 2.046736, 3.02769997)
    End Sub

    <Fact>
    Public Sub D2D_B_CablePort1_SitsOnTopOfTheUpperBox()
        ' (0, -A1, H_LU2 - (PnlH2 / 2 + PnlH)) = (0, -0.1016, 1.228344 - 0.219075 - 0.156718).
        Dim host = Place("D2D_B")
        AssertPort(host, "CablePort1", 0, -0.1016, 0.852551, 0, 0, -1)
        ' H_LU2 = 1.3, A1 = 0.12.
        AssertMoves(host, "CablePort1", "DimH_LU2", 1.3, "DimGenA1", 0.12, 0, -0.12, 0.924207)
        AssertAt(Place("D2D_B", Nothing, 1, 2, 3), "CablePort1", 1, 1.8984, 3.852551)
    End Sub

    <Fact>
    Public Sub D2D_CD_CablePorts1And4_SitOnTopAndSideOfUpperBox2()
        ' Port 1: (0, -(L_LU + B1), H - PnlH / 1.325) with H = PnlH2 + 2 PnlH = 1.064006, facing down.
        ' Port 4: ((w - 1.5 PnlH) / 2, -(L_LU + B1), -H / 2 + PnlH + PnlH2 + H_LU + H_U - (D1 - PlateDep / 3))
        ' with w = 1.05 PnlW: (0.3236976 / 2, -0.141732, 0.841121 - 0.020574), facing +X.
        Dim host = Place("D2D_CD")
        AssertPort(host, "CablePort1", 0, -0.141732, 0.933267887, 0, 0, -1)
        AssertPort(host, "CablePort4", 0.1618488, -0.141732, 0.820547, 1, 0, 0)
        ' B1 = 0.13, PnlH2 = 0.8: port 1 rises by the whole 0.08245, port 4 by half of it.
        AssertMoves(host, "CablePort1", "DimGenB1", 0.13, "DimPnlH2", 0.8, 0, -0.153368, 1.015717887)
        AssertPort(host, "CablePort4", 0.1618488, -0.153368, 0.861772, 1, 0, 0)
        AssertAt(Place("D2D_CD", Nothing, 1, 2, 3), "CablePort4", 1.1618488, 1.858268, 3.820547)
    End Sub

    <Fact>
    Public Sub D2D_F_CablePorts2And13_SitOnTheUpperSideAndUnderTheLowerBox()
        ' Port 2: ((PnlW - PnlH / 2) / 2, C1 + D1, -PnlH3 / 2 + PnlH + PnlH2 + H_LU2), facing +X.
        ' Port 13: (PnlW2, PnlL, -(PnlH3 - PnlH / 2) / 2), facing down.
        Dim host = Place("D2D_F")
        AssertPort(host, "CablePort2", 0.25908, 0.172974, 0.856234, 1, 0, 0)
        AssertPort(host, "CablePort13", 0.1524, 0.1016, -0.48768, 0, 0, -1)
        ' PnlH3 = 1.2, PnlH = 0.2.
        AssertMoves(host, "CablePort13", "DimPnlH3", 1.2, "DimPnlH", 0.2, 0.1524, 0.1016, -0.55)
        AssertPort(host, "CablePort2", 0.25353, 0.172974, 0.810564, 1, 0, 0)
        AssertAt(Place("D2D_F", Nothing, 1, 2, 3), "CablePort13", 1.1524, 2.1016, 2.51232)
    End Sub

    <Fact>
    Public Sub D2L_B_CablePort1_SitsOnTopOfTheUpperBox()
        ' (0, -A1, H_LU2 - (PnlH2 / 2 + PnlH)) = (0, -0.1016, 1.235202 - 0.22225 - 0.1524).
        Dim host = Place("D2L_B")
        AssertPort(host, "CablePort1", 0, -0.1016, 0.860552, 0, 0, -1)
        ' PnlH = 0.2, A1 = 0.12.
        AssertMoves(host, "CablePort1", "DimPnlH", 0.2, "DimGenA1", 0.12, 0, -0.12, 0.812952)
        AssertAt(Place("D2L_B", Nothing, 1, 2, 3), "CablePort1", 1, 1.8984, 3.860552)
    End Sub

    <Fact>
    Public Sub D2L_CD_CablePorts1And3_SitOnTopAndSideOfUpperBox2()
        ' Port 1: (0, -(L_LU + C1), H - PnlH / 1.45) with H = PnlH2 + 2 PnlH = 1.0414, facing down.
        ' Port 3: ((w - PnlH / 2) / 2, -(L_LU + C1), -H / 2 + PnlH + PnlH2 + H_LU + H_U - PlateDep / 3)
        ' with w = 1.05 PnlW: (0.3238246 / 2, -0.141732, 0.842772 - 0.0127), facing +X.
        Dim host = Place("D2L_CD")
        AssertPort(host, "CablePort1", 0, -0.141732, 0.940675862, 0, 0, -1)
        AssertPort(host, "CablePort3", 0.1619123, -0.141732, 0.830072, 1, 0, 0)
        ' C1 = 0.13, H_LU = 0.4: port 3 rises by 0.071578, port 1 stays.
        AssertMoves(host, "CablePort1", "DimGenC1", 0.13, "DimH_LU", 0.4, 0, -0.153368, 0.940675862)
        AssertPort(host, "CablePort3", 0.1619123, -0.153368, 0.90165, 1, 0, 0)
        AssertAt(Place("D2L_CD", Nothing, 1, 2, 3), "CablePort3", 1.1619123, 1.858268, 3.830072)
    End Sub

    <Fact>
    Public Sub FMVA_Datum_AtTheOrigin_Box2_AroundTheLampPivot()
        ' Box2 runs from -0.2 Thk for Thk along X and spans 0.6 W ± 0.25 W in Z.
        Dim host = Place("FMVA")
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        AssertSpan(host, "Box2", 0, -0.03556, 0.14224)
        AssertSpan(host, "Box2", 2, 0.10668, 0.25908)
        ' Thk = 0.2, W = 0.4.
        host.SetInput("DimThk", 0.2)
        host.SetInput("DimW", 0.4)
        host.Evaluate()
        AssertSpan(host, "Box2", 0, -0.04, 0.16)
        AssertSpan(host, "Box2", 2, 0.14, 0.34)
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        AssertAt(Place("FMVA", Nothing, 1, 2, 3), "DatumPoint1", 1, 2, 3)
    End Sub

    <Fact>
    Public Sub FMVAL_Datum_AtTheOrigin_LEDBox1_AtTheBracketEnd()
        ' LEDBox1 runs from -LedBrack for 0.05 Thk along X and spans 0.0625 W ± 0.5 W in Z.
        Dim host = Place("FMVAL")
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        AssertSpan(host, "LEDBox1", 0, -0.438912, -0.4303268)
        AssertSpan(host, "LEDBox1", 2, -0.2667, 0.3429)
        ' LedBrack = 0.5, W = 0.8.
        host.SetInput("DimLedBrack", 0.5)
        host.SetInput("DimW", 0.8)
        host.Evaluate()
        AssertSpan(host, "LEDBox1", 0, -0.5, -0.4914148)
        AssertSpan(host, "LEDBox1", 2, -0.35, 0.45)
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        AssertAt(Place("FMVAL", Nothing, 1, 2, 3), "DatumPoint1", 1, 2, 3)
    End Sub

    <Fact>
    Public Sub FMVA_FMVAL_LampTurnsAboutItsPivotWithDimRotAngle()
        ' A quarter turn by -RotAngle about Y sends the lamp's local X onto Z and its Z onto -X.
        ' FMVA, pivot (0, 0, 0.6 W): Box2 X = ±0.25 W, Z = 0.6 W + (-0.2 Thk .. 0.8 Thk).
        Dim turned As New Dictionary(Of String, Double) From {{"DimRotAngle", Math.PI / 2}}
        Dim fmva = Place("FMVA", turned)
        AssertSpan(fmva, "Box2", 0, -0.0762, 0.0762)
        AssertSpan(fmva, "Box2", 2, 0.14732, 0.32512)
        ' FMVAL, pivot X = -LedBrack + 0.35 Thk = -0.3788156: LEDBox1 X = pivot - (-0.4375 W .. 0.5625 W),
        ' Z = -0.35 Thk .. -0.3 Thk.
        Dim fmval = Place("FMVAL", turned)
        AssertSpan(fmval, "LEDBox1", 0, -0.7217156, -0.1121156)
        AssertSpan(fmval, "LEDBox1", 2, -0.0600964, -0.0515112)
    End Sub

    <Fact>
    Public Sub FSQC1_CablePort1_SitsOnTopOfTheHub()
        ' (0, -H / 2, A - 1.606 B) = (0, -0.009525, 0.254 - 0.127272288), facing down.
        Dim host = Place("FSQC1")
        AssertPort(host, "CablePort1", 0, -0.009525, 0.126727712, 0, 0, -1)
        ' A = 0.3, H = 0.03.
        AssertMoves(host, "CablePort1", "DimFSQC_A", 0.3, "DimFSQC_H", 0.03, 0, -0.015, 0.172727712)
        AssertAt(Place("FSQC1", Nothing, 1, 2, 3), "CablePort1", 1, 1.990475, 3.126727712)
    End Sub

    <Fact>
    Public Sub FSQC2_CablePort1_SitsOnTopOfTheHub()
        ' (0, -H / 2, E / 2.2 + B / 4) = (0, -0.01905, 0.2159 / 2.2 + 0.03175), facing down.
        Dim host = Place("FSQC2")
        AssertPort(host, "CablePort1", 0, -0.01905, 0.129886364, 0, 0, -1)
        ' E = 0.22, B = 0.2.
        AssertMoves(host, "CablePort1", "DimFSQC_E", 0.22, "DimFSQC_B", 0.2, 0, -0.01905, 0.15)
        AssertAt(Place("FSQC2", Nothing, 1, 2, 3), "CablePort1", 1, 1.98095, 3.129886364)
    End Sub

    <Fact>
    Public Sub FSQC3_Datum_AtTheOrigin_BodyCentredOnIt()
        ' The body spans ±F / 2 in X and ±G / 2 in Z.
        Dim host = Place("FSQC3")
        AssertAt(host, "DatumPoint1", 0, 0, 0)
        AssertSpan(host, "Body", 0, -0.1143, 0.1143)
        AssertSpan(host, "Body", 2, -0.174625, 0.174625)
        ' F = 0.3, G = 0.4.
        host.SetInput("DimFSQC_F", 0.3)
        host.SetInput("DimFSQC_G", 0.4)
        host.Evaluate()
        AssertSpan(host, "Body", 0, -0.15, 0.15)
        AssertSpan(host, "Body", 2, -0.2, 0.2)
        AssertAt(Place("FSQC3", Nothing, 1, 2, 3), "DatumPoint1", 1, 2, 3)
    End Sub

    <Theory>
    <InlineData("ACE1", "DimDL", 0.1, "Shroud4", "Shroud")>
    <InlineData("ACE3", "DimDH2", 1.6, "Filter4", "Filter")>
    <InlineData("CMPVHub", "DimThk", 0, "HubCylinder1", "HubBox1")>
    <InlineData("CMPVWall", "DimThk", 0, "Mount1", "Cylinder1")>
    <InlineData("CMPVYoke", "DimThk", 0, "Box21", "Cylinder1")>
    <InlineData("D2D_B", "DimH_LU2", 1.0, "Terminal", "UpperBox")>
    <InlineData("D2D_CD", "DimPnlH", 0.4, "UpperBox2", "UpperBox")>
    <InlineData("D2D_F", "DimH_LU", 1.4, "Terminal", "UpperBox")>
    <InlineData("D2L_B", "DimH_LU2", 1.1, "Terminal", "UpperBox")>
    <InlineData("D2L_CD", "DimPnlH", 0.8, "LowerBox2", "LowerBox")>
    <InlineData("FMVA", "DimThk", 0, "Box2", "BracketBox3")>
    <InlineData("FMVAL", "DimBrL", 0.4, "Box3", "Box4")>
    <InlineData("FSQC1", "DimFSQC_C", 0, "Filter", "Filter2")>
    <InlineData("FSQC2", "DimFSQC_C", 0, "Cover", "Hub")>
    <InlineData("FSQC3", "DimFSQC_C", 0, "Filter2", "Filter")>
    Public Sub Shape_IsDroppedWhenItsLengthIsNotPositive(className As String, input As String, value As Double, dropped As String, kept As String)
        ' Lengths at these values: ACE1 5 DL / 48 - 0.01905 = -0.0086 while - 0.00635 keeps 0.0041;
        ' ACE3 DH2 - DH + (DH - DH / 1.05) / 2 = -0.1018 + 0.0405; D2D_B H_LU2 - 0.751586 -
        ' 0.425196 + 0.06755 = -0.109; D2D_CD 1.05 PnlW - 1.5 PnlH = 0.58354 - 0.6; D2D_F H_LU -
        ' 1.06426 - 0.439674 + 0.0889 = -0.015; D2L_B H_LU2 - 0.7493 - 0.435049 + 0.0762 = -0.0081;
        ' D2L_CD 0.39685 - PnlH / 2 = -0.00315; FMVAL (BrL - L) / 2 / sin 45° - 0.07 Thk cos 45° =
        ' 0.0071 - 0.0085; the others are a multiple of the input set to 0.
        AssertGuardDrops(className, input, value, dropped, kept)
    End Sub

    ''' <summary>Where the port lies and which way it faces.</summary>
    Private Shared Sub AssertPort(host As SymbolHost, port As String, x As Double, y As Double, z As Double,
                                  nx As Double, ny As Double, nz As Double)
        AssertAt(host, port, x, y, z)
        AssertNormal(host, port, nx, ny, nz)
    End Sub

    ''' <summary>Changes two inputs, evaluates again and checks that the port moved to (x, y, z), facing as before.</summary>
    Private Shared Sub AssertMoves(host As SymbolHost, port As String, input1 As String, value1 As Double,
                                   input2 As String, value2 As Double, x As Double, y As Double, z As Double)
        Dim normal = DirectCast(host.AssemblyOutput(port).Output, GenericPort).NormalVector
        host.SetInput(input1, value1)
        host.SetInput(input2, value2)
        host.Evaluate()
        AssertPort(host, port, x, y, z, normal.X, normal.Y, normal.Z)
    End Sub

End Class
