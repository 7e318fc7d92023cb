Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

''' <summary>
''' Each fact places one symbol class with its default inputs and checks a cable port's position and
''' -Z facing. It then changes two inputs, evaluates again and checks the port's new position. Last,
''' it places the class at (1, 2, 3) and checks that the port shifts by that offset. The numbers
''' come from the port formula written above each first assertion.
''' </summary>
Public Class EBMTests

    ''' <summary>
    ''' Only L and B change here, so X stays -K = -0.08255 while Y becomes L = 0.1 and Z becomes B /
    ''' 2 = 0.35.
    ''' </summary>
    <Fact>
    Public Sub EBM_CablePort3_SitsOnTheSmallConduitEnd()
        ' (-K, L, B/2) = (-0.08255, 0.079502, 0.62865 / 2).
        Dim host = Place("EBM")
        AssertPort(host, "CablePort3", -0.08255, 0.079502, 0.314325)
        ' L = 0.1, B = 0.7, evaluated again.
        AssertMoves(host, "CablePort3", "DimL", 0.1, "DimB", 0.7, -0.08255, 0.1, 0.35)
        ' The placed port is the default one shifted by (1, 2, 3): 1 - 0.08255 = 0.91745, 2 +
        ' 0.079502 = 2.079502, 3 + 0.314325 = 3.314325.
        AssertAt(Place("EBM", Nothing, 1, 2, 3), "CablePort3", 0.91745, 2.079502, 3.314325)
    End Sub

    ''' <summary>
    ''' X is -K + V, so V = 0.05 gives -0.08255 + 0.05 = -0.03255, and Z becomes 1.2 / 2 = 0.6.
    ''' </summary>
    <Fact>
    Public Sub EBMB_K_CablePort3_SitsOnTheMiddleConduitEnd()
        ' (-K + V, 0, B/2) = (-0.08255 + 0.031242, 0, 1.0541 / 2).
        Dim host = Place("EBMB_K")
        AssertPort(host, "CablePort3", -0.051308, 0, 0.52705)
        ' V = 0.05, B = 1.2.
        AssertMoves(host, "CablePort3", "DimV", 0.05, "DimB", 1.2, -0.03255, 0, 0.6)
        AssertAt(Place("EBMB_K", Nothing, 1, 2, 3), "CablePort3", 0.948692, 2, 3.52705)
    End Sub

    ''' <summary>
    ''' Y is -L, so L = 0.1 puts the port at Y = -0.1; Z keeps 0.65405 because B is not one of the
    ''' changed inputs.
    ''' </summary>
    <Fact>
    Public Sub EBMB_L_CablePort1_SitsOnTheLowerConduitEnd()
        ' (-K, -L, B/2) = (-0.1016, -0.0889, 1.3081 / 2).
        Dim host = Place("EBMB_L")
        AssertPort(host, "CablePort1", -0.1016, -0.0889, 0.65405)
        ' K = 0.12, L = 0.1.
        AssertMoves(host, "CablePort1", "DimK", 0.12, "DimL", 0.1, -0.12, -0.1, 0.65405)
        AssertAt(Place("EBMB_L", Nothing, 1, 2, 3), "CablePort1", 0.8984, 1.9111, 3.65405)
    End Sub

    <Fact>
    Public Sub EBMS_CablePort1_SitsOnTheSmallConduitEnd()
        ' (-K, -L, B/2) = (-0.08255, -0.079502, 0.43815 / 2).
        Dim host = Place("EBMS")
        AssertPort(host, "CablePort1", -0.08255, -0.079502, 0.219075)
        ' L = 0.06, B = 0.5.
        AssertMoves(host, "CablePort1", "DimL", 0.06, "DimB", 0.5, -0.08255, -0.06, 0.25)
        AssertAt(Place("EBMS", Nothing, 1, 2, 3), "CablePort1", 0.91745, 1.920498, 3.219075)
    End Sub

    ''' <summary>
    ''' With V = 0.04 and K = 0.1, X = -0.1 + 0.04 = -0.06; Y stays 0 and Z = B / 2 stays 0.52705
    ''' because neither depends on V or K.
    ''' </summary>
    <Fact>
    Public Sub EBMS_K_CablePort5_SitsOnTheMiddleConduitEnd()
        ' (-K + V, 0, B/2) = (-0.08255 + 0.031242, 0, 1.0541 / 2).
        Dim host = Place("EBMS_K")
        AssertPort(host, "CablePort5", -0.051308, 0, 0.52705)
        ' V = 0.04, K = 0.1.
        AssertMoves(host, "CablePort5", "DimV", 0.04, "DimK", 0.1, -0.06, 0, 0.52705)
        AssertAt(Place("EBMS_K", Nothing, 1, 2, 3), "CablePort5", 0.948692, 2, 3.52705)
    End Sub

    ''' <summary>
    ''' X is -(K + K / 3) = -4K / 3, so K = 0.09 gives -0.12. J = 0.1 moves Y to -0.1, while Z = E /
    ''' 2 stays put.
    ''' </summary>
    <Fact>
    Public Sub EBMXB_CablePort3_SitsOnTheDrainConduitEnd()
        ' (-K - K/3, -J, E/2) = (-4 * 0.076454 / 3, -0.079248, 0.435102 / 2).
        Dim host = Place("EBMXB")
        AssertPort(host, "CablePort3", -0.101938667, -0.079248, 0.217551)
        ' K = 0.09, J = 0.1.
        AssertMoves(host, "CablePort3", "DimK", 0.09, "DimJ", 0.1, -0.12, -0.1, 0.217551)
        AssertAt(Place("EBMXB", Nothing, 1, 2, 3), "CablePort3", 0.898061333, 1.920752, 3.217551)
    End Sub

    ''' <summary>
    ''' E = 0.6 is below the default 0.69215, so the port drops to Z = 0.3 while X = -K is
    ''' unchanged.
    ''' </summary>
    <Fact>
    Public Sub EBMXC_CablePort2_SitsOnTheControlConduitEnd()
        ' (-K, J, E/2) = (-0.083312, 0.079248, 0.69215 / 2).
        Dim host = Place("EBMXC")
        AssertPort(host, "CablePort2", -0.083312, 0.079248, 0.346075)
        ' J = 0.1, E = 0.6.
        AssertMoves(host, "CablePort2", "DimJ", 0.1, "DimE", 0.6, -0.083312, 0.1, 0.3)
        AssertAt(Place("EBMXC", Nothing, 1, 2, 3), "CablePort2", 0.916688, 2.079248, 3.346075)
    End Sub

    ''' <summary>
    ''' This port sits on the -E / 2 side, so E = 0.5 gives Z = -0.25, and the placed Z is 3 -
    ''' 0.217551 = 2.782449. Y stays -J because J is not changed.
    ''' </summary>
    <Fact>
    Public Sub EBMXD_CablePort6_SitsOnTheFarDrainConduitEnd()
        ' (-K - K/3, -J, -E/2) = (-4 * 0.076454 / 3, -0.079248, -0.435102 / 2).
        Dim host = Place("EBMXD")
        AssertPort(host, "CablePort6", -0.101938667, -0.079248, -0.217551)
        ' E = 0.5, K = 0.09.
        AssertMoves(host, "CablePort6", "DimE", 0.5, "DimK", 0.09, -0.12, -0.079248, -0.25)
        AssertAt(Place("EBMXD", Nothing, 1, 2, 3), "CablePort6", 0.898061333, 1.920752, 2.782449)
    End Sub

    <Fact>
    Public Sub EBMXS_CablePort1_SitsOnTheMainConduitEnd()
        ' (-K, 0, E/2) = (-0.076454, 0, 0.435102 / 2).
        Dim host = Place("EBMXS")
        AssertPort(host, "CablePort1", -0.076454, 0, 0.217551)
        ' E = 0.5, K = 0.09.
        AssertMoves(host, "CablePort1", "DimE", 0.5, "DimK", 0.09, -0.09, 0, 0.25)
        AssertAt(Place("EBMXS", Nothing, 1, 2, 3), "CablePort1", 0.923546, 2, 3.217551)
    End Sub

    <Fact>
    Public Sub ZENTANIA_CablePort3_SitsOnTheMainConduitEnd()
        ' (-K, 0, B/2) = (-0.08255, 0, 0.62865 / 2).
        Dim host = Place("ZENTANIA")
        AssertPort(host, "CablePort3", -0.08255, 0, 0.314325)
        ' B = 0.7, K = 0.1.
        AssertMoves(host, "CablePort3", "DimB", 0.7, "DimK", 0.1, -0.1, 0, 0.35)
        AssertAt(Place("ZENTANIA", Nothing, 1, 2, 3), "CablePort3", 0.91745, 2, 3.314325)
    End Sub

    ''' <summary>
    ''' Z is -B / 2 here, so the placed port lies below the origin's Z: 3 - 0.52705 = 2.47295.
    ''' </summary>
    <Fact>
    Public Sub ZENTANIA_K_CablePort4_SitsOnTheFarMiddleConduitEnd()
        ' (-K + V, 0, -B/2) = (-0.08255 + 0.031242, 0, -1.0541 / 2).
        Dim host = Place("ZENTANIA_K")
        AssertPort(host, "CablePort4", -0.051308, 0, -0.52705)
        ' V = 0.05, B = 1.2.
        AssertMoves(host, "CablePort4", "DimV", 0.05, "DimB", 1.2, -0.03255, 0, -0.6)
        AssertAt(Place("ZENTANIA_K", Nothing, 1, 2, 3), "CablePort4", 0.948692, 2, 2.47295)
    End Sub

    <Fact>
    Public Sub ZENTANIA_LM_CablePort5_SitsOnTheUpperConduitEnd()
        ' (-K, L, B/2) = (-0.1016, 0.0889, 1.3081 / 2).
        Dim host = Place("ZENTANIA_LM")
        AssertPort(host, "CablePort5", -0.1016, 0.0889, 0.65405)
        ' L = 0.1, B = 1.4.
        AssertMoves(host, "CablePort5", "DimL", 0.1, "DimB", 1.4, -0.1016, 0.1, 0.7)
        AssertAt(Place("ZENTANIA_LM", Nothing, 1, 2, 3), "CablePort5", 0.8984, 2.0889, 3.65405)
    End Sub

    <Fact>
    Public Sub EBMXS_Mount3Box3_EndsOnTheMountPlane()
        ' From C/2 - E = 0.229108 - 0.435102 up to -0.275A = -0.275 * 0.561594, where Mount3Box1 ends.
        Dim host = Place("EBMXS")
        AssertSpan(host, "Mount3Box3", 2, -0.205994, -0.15443835)
        ' Mount3Box1 starts at -C / 2 = -0.229108, lower than Mount3Box3's start of -0.205994, so
        ' the two boxes share only their upper end.
        AssertSpan(host, "Mount3Box1", 2, -0.229108, -0.15443835)
    End Sub

    ''' <summary>
    ''' Each row sets one input so that the named shape's computed length becomes zero or negative;
    ''' that shape must be gone while the shape named after it stays. For EBMXB, E = 0.535 is chosen
    ''' so the two clamp boxes' lengths, -0.00074285 and 0.00206512, fall on either side of zero.
    ''' They differ by 0.005A.
    ''' </summary>
    <Theory>
    <InlineData("EBM", "DimB", 0.55, "Mount1Box1", "Mount1Box2")>
    <InlineData("EBMB_K", "DimM", 0.15, "Box2", "Box1")>
    <InlineData("EBMB_L", "DimB", 1.1, "Mount2Box1", "Mount2Box2")>
    <InlineData("EBMS", "DimG", 0.25, "FrontCylinder1", "FrontPrism1")>
    <InlineData("EBMS_K", "DimG", 0.27, "FrontCylinder2", "MidBox1")>
    <InlineData("EBMXB", "DimE", 0.535, "ClampBox1", "ClampBox3")>
    <InlineData("EBMXC", "DimC", 0.94, "Mount1Box3", "Mount1Box1")>
    <InlineData("EBMXD", "DimC", 0.3, "Mount4Box1", "EnclosureBox1")>
    <InlineData("EBMXS", "DimE", 0.38, "Mount3Box3", "Mount3Box1")>
    <InlineData("ZENTANIA", "DimF", 0.2, "SwitchCylinder1", "FrontPrism2")>
    <InlineData("ZENTANIA_K", "DimG", 0.27, "FrontCylinder4", "HingeBox1")>
    <InlineData("ZENTANIA_LM", "DimB", 1.1, "Mount3Box1", "Mount3Box2")>
    Public Sub Shape_IsDroppedWhenItsLengthIsNotPositive(className As String, input As String, value As Double, dropped As String, kept As String)
        ' Lengths at these values: EBM 0.15A - (A - B) = 0.0981075 - 0.10405; EBMB_K 0.4G + M - G =
        ' -0.0164208; EBMS G - M = 0.25 - 0.26035; EBMXB (0.9A - E)/2 + 0.025A = -0.00074285 while
        ' + 0.03A keeps 0.00206512; EBMXC C/2 - 0.275A - (C - E) = 0.243686 - 0.24785; EBMXD C/2 -
        ' 0.275A = 0.15 - 0.15443835; EBMXS 0.07466965 - 0.078216; ZENTANIA (F - E)/2 + 0.1E =
        ' -0.0323848; the others alike.
        AssertGuardDrops(className, input, value, dropped, kept)
    End Sub

    ''' <summary>Where the port lies; every port of these classes faces along -Z.</summary>
    Private Shared Sub AssertPort(host As SymbolHost, port As String, x As Double, y As Double, z As Double)
        AssertAt(host, port, x, y, z)
        ' One fixed normal is enough because every port in these classes faces -Z. Ports facing
        ' other ways need the normal passed in, as in the AssertPort of ACETests.
        AssertNormal(host, port, 0, 0, -1)
    End Sub

    ''' <summary>Changes two inputs, evaluates again and checks that the same port moved to (x, y, z).</summary>
    Private Shared Sub AssertMoves(host As SymbolHost, port As String, input1 As String, value1 As Double,
                                   input2 As String, value2 As Double, x As Double, y As Double, z As Double)
        ' The port object is captured before the inputs change, so it can be compared with the one
        ' that is present after evaluation.
        Dim kept = host.AssemblyOutput(port).Output
        host.SetInput(input1, value1)
        host.SetInput(input2, value2)
        host.Evaluate()
        ' Assert.Same checks reference identity, so evaluation must update the existing port
        ' object rather than build a new one. Anything that holds the port keeps seeing its
        ' current position.
        Assert.Same(kept, host.AssemblyOutput(port).Output)
        AssertPort(host, port, x, y, z)
    End Sub

End Class
