Imports System.Threading
Imports Ingr.SP3D.Equipment.Middle
Imports StandIn
Imports Xunit

''' <summary>
''' Most Facts place one LLA or MLLA class, check a port with the defaults, then check it again with
''' one input changed at origin (1, 2, 3); later tests cover re-evaluation, user-owned outputs,
''' clamped inputs, guards and rotation.
''' </summary>
Public Class LLATests

    ''' <summary>
    ''' MPM defaults A = 0.719582, H = 0.06858 and MP_H2 = 0.113284 give (0.359791, 0, 0.04572 -
    ''' 0.113284); A changes only X, so Z stays 0.067564 below the origin.
    ''' </summary>
    <Fact>
    Public Sub LLA_MPM_CablePort1_SitsAtTheFixtureTip()
        ' X = A/2 = 0.719582 / 2; Z = 2H/3 - MP_H2 = 2 * 0.06858 / 3 - 0.113284.
        AssertAt(Place("LLA_MPM"), "CablePort1", 0.359791, 0, -0.067564)
        ' A = 0.9 and the origin at (1, 2, 3): X = 1 + 0.45, Z = 3 - 0.067564.
        AssertAt(Place("LLA_MPM", New Dictionary(Of String, Double) From {{"DimMLLA_A", 0.9}}, 1, 2, 3),
                 "CablePort1", 1.45, 2, 2.932436)
    End Sub

    ''' <summary>
    ''' Only A moves this port's X; Z = -0.02286 stays, giving 3 - 0.02286 = 2.97714.
    ''' </summary>
    <Fact>
    Public Sub LLA_EM_CablePort1_SitsAtTheTerminal2Tip()
        ' X = A/2 = 1.329182 / 2; Z = -H/3 = -0.06858 / 3.
        AssertAt(Place("LLA_EM"), "CablePort1", 0.664591, 0, -0.02286)
        ' A = 1.5 at (1, 2, 3): X = 1 + 0.75.
        AssertAt(Place("LLA_EM", Inputs("DimMLLA_A", 1.5), 1, 2, 3), "CablePort1", 1.75, 2, 2.97714)
    End Sub

    ''' <summary>
    ''' FC_H changes Z only; X keeps the default A/2 = 0.359791, which gives 1.359791.
    ''' </summary>
    <Fact>
    Public Sub LLA_FC_CablePort1_SitsOnTheTerminalAxis()
        ' X = A/2; Z = 2H/3 - FC_H = 0.04572 - 0.078232.
        AssertAt(Place("LLA_FC"), "CablePort1", 0.359791, 0, -0.032512)
        ' FC_H = 0.1 at (1, 2, 3): Z = 3 + 0.04572 - 0.1.
        AssertAt(Place("LLA_FC", Inputs("DimMLLA_FC_H", 0.1), 1, 2, 3), "CablePort1", 1.359791, 2, 2.94572)
    End Sub

    ''' <summary>
    ''' The same default A as MPM, but this port sits on the -X side: 1 - 0.45 = 0.55.
    ''' </summary>
    <Fact>
    Public Sub LLA_OC_CablePort1_SitsAtTheMinusXEnd()
        ' X = -A/2; Z = 2H/3 - OC_H = 0.04572 - 0.1651.
        AssertAt(Place("LLA_OC"), "CablePort1", -0.359791, 0, -0.11938)
        ' A = 0.9 at (1, 2, 3): X = 1 - 0.45.
        AssertAt(Place("LLA_OC", Inputs("DimMLLA_A", 0.9), 1, 2, 3), "CablePort1", 0.55, 2, 2.88062)
    End Sub

    ''' <summary>
    ''' OW is the only case here with a Y offset; the default W is 0.157988, and H/80 + H/3 + H/1.8
    ''' = 0.00085725 + 0.02286 + 0.0381 = 0.06171725, so the default OW_H is 0.20564.
    ''' </summary>
    <Fact>
    Public Sub LLA_OW_CablePort1_SitsOffTheWallSide()
        ' Y = -W/2 - H/8 = -0.078994 - 0.0085725; Z = -OW_H + H/80 + H/3 + H/1.8.
        AssertAt(Place("LLA_OW"), "CablePort1", 0.359791, -0.0875665, -0.14392275)
        ' W = 0.2 at (1, 2, 3): Y = 2 - 0.1 - 0.0085725.
        AssertAt(Place("LLA_OW", Inputs("DimMLLA_W", 0.2), 1, 2, 3), "CablePort1", 1.359791, 1.8914275, 2.85607725)
    End Sub

    ''' <summary>
    ''' P_H enters with weight -1, so raising it from 0.119888 to 0.15 lowers Z by 0.030112, from
    ''' -0.1050925 to -0.1352045.
    ''' </summary>
    <Fact>
    Public Sub LLA_PLM_CablePort1_SitsBelowThePole()
        ' Z = -P_C/2 - P_H + H - H/3 - H/72 = -0.029972 - 0.119888 + 0.06858 - 0.02286 - 0.0009525.
        AssertAt(Place("LLA_PLM"), "CablePort1", 0.359791, 0, -0.1050925)
        ' P_H = 0.15 at (1, 2, 3): Z = 3 - 0.1352045.
        AssertAt(Place("LLA_PLM", Inputs("DimMLLA_P_H", 0.15), 1, 2, 3), "CablePort1", 1.359791, 2, 2.8647955)
    End Sub

    ''' <summary>
    ''' PM checks CablePort2 with A = 0.80518 and X = D - A; D = 0.35 gives 0.35 - 0.80518 =
    ''' -0.45518, so 0.54482 with the origin added.
    ''' </summary>
    <Fact>
    Public Sub LLA_PM_CablePort2_SitsAtTheFarTerminal()
        ' (D - A, 0, H/4 - PM_H) = (0.30988 - 0.80518, 0, 0.017145 - 0.138684).
        AssertAt(Place("LLA_PM"), "CablePort2", -0.4953, 0, -0.121539)
        ' D = 0.35 at (1, 2, 3): X = 1 + 0.35 - 0.80518.
        AssertAt(Place("LLA_PM", Inputs("DimMLLA_PM_D", 0.35), 1, 2, 3), "CablePort2", 0.54482, 2, 2.878461)
    End Sub

    ''' <summary>
    ''' The MLLA classes here share the defaults Length/2 = 0.329438 and CPHeight = 0.08382.
    ''' </summary>
    <Fact>
    Public Sub MLLA_FMS_CablePort1_SitsAtTheConduitEnd()
        ' X = Length/2; Z = CPHeight - FMHeight = 0.08382 - 0.12319.
        AssertAt(Place("MLLA_FMS"), "CablePort1", 0.329438, 0, -0.03937)
        ' FMHeight = 0.13 at (1, 2, 3): Z = 3 + 0.08382 - 0.13.
        AssertAt(Place("MLLA_FMS", Inputs("DimFMHeight", 0.13), 1, 2, 3), "CablePort1", 1.329438, 2, 2.95382)
    End Sub

    ''' <summary>
    ''' Height cancels, so Z is CPHeight - CMHeight; CMHeight moving from 0.166878 to 0.2 shifts Z
    ''' from -0.083058 to -0.11618.
    ''' </summary>
    <Fact>
    Public Sub MLLA_OCS_CablePort1_SitsAtTheConduitEnd()
        ' Z = -(CMHeight - Height) - (Height - CPHeight) = 0.08382 - 0.166878.
        AssertAt(Place("MLLA_OCS"), "CablePort1", 0.329438, 0, -0.083058)
        ' CMHeight = 0.2 at (1, 2, 3): Z = 3 + 0.08382 - 0.2.
        AssertAt(Place("MLLA_OCS", Inputs("DimCMHeight", 0.2), 1, 2, 3), "CablePort1", 1.329438, 2, 2.88382)
    End Sub

    ''' <summary>
    ''' Z reduces to the same difference as in OCS, with a larger default CMHeight of 0.205232.
    ''' </summary>
    <Fact>
    Public Sub MLLA_OCW_CablePort1_SitsAtTheConduitEnd()
        ' Z = CPHeight - CMHeight = 0.08382 - 0.205232.
        AssertAt(Place("MLLA_OCW"), "CablePort1", 0.329438, 0, -0.121412)
        ' CMHeight = 0.25 at (1, 2, 3): Z = 3 + 0.08382 - 0.25.
        AssertAt(Place("MLLA_OCW", Inputs("DimCMHeight", 0.25), 1, 2, 3), "CablePort1", 1.329438, 2, 2.83382)
    End Sub

    ''' <summary>
    ''' ClampHeight adds straight to the depth below the origin: 0.028448 + 0.06 = 0.088448.
    ''' </summary>
    <Fact>
    Public Sub MLLA_PMK_CablePort1_SitsAtTheConduitEnd()
        ' Z = -(Height - CPHeight) - ClampHeight = -0.028448 - 0.052324.
        AssertAt(Place("MLLA_PMK"), "CablePort1", 0.329438, 0, -0.080772)
        ' ClampHeight = 0.06 at (1, 2, 3): Z = 3 - 0.028448 - 0.06.
        AssertAt(Place("MLLA_PMK", Inputs("DimClampHeight", 0.06), 1, 2, 3), "CablePort1", 1.329438, 2, 2.911552)
    End Sub

    ''' <summary>
    ''' The default Height is 0.112268; 0.12 - 0.08382 = 0.03618 below the origin gives 2.96382.
    ''' </summary>
    <Fact>
    Public Sub MLLA_PMS_CablePort1_SitsAtTheConduitEnd()
        ' Z = -(Height - CPHeight) = -(0.112268 - 0.08382).
        AssertAt(Place("MLLA_PMS"), "CablePort1", 0.329438, 0, -0.028448)
        ' Height = 0.12 at (1, 2, 3): Z = 3 - (0.12 - 0.08382).
        AssertAt(Place("MLLA_PMS", Inputs("DimHeight", 0.12), 1, 2, 3), "CablePort1", 1.329438, 2, 2.96382)
    End Sub

    <Fact>
    Public Sub Reevaluating_KeepsThePortAndMovesIt()
        Dim host = Place("LLA_MPM")
        ' The port object is held before the change, so Assert.Same below requires Evaluate to
        ' move that same object rather than make a new one.
        Dim port = host.AssemblyOutput("CablePort1").Output
        host.SetInput("DimMLLA_A", 0.9)
        host.Evaluate()
        Assert.Same(port, host.AssemblyOutput("CablePort1").Output)
        ' 0.9 / 2 = 0.45, while Z stays -0.067564 because A does not enter it.
        AssertAt(host, "CablePort1", 0.45, 0, -0.067564)
    End Sub

    <Fact>
    Public Sub DeletedOrUserControlledOutputs_AreLeftAlone()
        Dim host = Place("LLA_MPM")
        ' Each of three outputs is taken out of the evaluator's hands in a different way: user
        ' control, the deleted flag with the object kept, and the deleted flag with the object
        ' removed.
        host.SetControlledByUser(host.AssemblyOutput("CablePort1").Output, True)
        host.AssemblyOutput("CablePort2").HasBeenDeletedByUser = True
        host.AssemblyOutput("DatumPoint1").Output = Nothing
        host.AssemblyOutput("DatumPoint1").HasBeenDeletedByUser = True
        host.SetInput("DimMLLA_A", 0.9)
        host.Evaluate()
        ' Both ports keep their default positions although A is now 0.9; under the same steps
        ' without these flags, Reevaluating_KeepsThePortAndMovesIt moves CablePort1 to X 0.45.
        AssertAt(host, "CablePort1", 0.359791, 0, -0.067564)
        AssertAt(host, "CablePort2", -0.359791, 0, -0.067564)
        ' A deleted output whose object was removed is not created again.
        Assert.Null(host.AssemblyOutput("DatumPoint1").Output)
    End Sub

    ''' <summary>Out of range, the box comes up and the value is clamped; the bracket's X centre is the value / 2.</summary>
    <Theory>
    <InlineData("LLA_MPM", "DimMLLA_MP_B", 0.2, True, 0.3048, "MagnaPro")>
    <InlineData("LLA_MPM", "DimMLLA_MP_B", 0.6, True, 0.5588, "MagnaPro")>
    <InlineData("LLA_MPM", "DimMLLA_MP_B", 0.5588, False, 0.5588, "MagnaPro")>
    <InlineData("LLA_PLM", "DimMLLA_P_F", 0.2, True, 0.3048, "Mount")>
    <InlineData("LLA_PLM", "DimMLLA_P_F", 0.6, True, 0.5334, "Mount")>
    <InlineData("LLA_PLM", "DimMLLA_P_F", 0.5334, False, 0.5334, "Mount")>
    Public Sub GapOutOfRange_ShowsTheBoxAndClamps(className As String, name As String, value As Double,
                                                  boxShown As Boolean, clamped As Double, bracket As String)
        Dim shown As Boolean
        ' shown comes back True only if the watcher found a Dimension Error box while the class
        ' was being placed.
        Dim host = PlaceClosingBoxes(className, name, value, shown)
        Assert.Equal(boxShown, shown)
        ' The stored input holds the clamped value: MP_B of 0.2 becomes the lower bound 0.3048 and
        ' 0.6 the upper bound 0.5588, while 0.5588 itself is in range and raises no box.
        Assert.Equal(clamped, host.Inputs().First(Function(i) i.Key = name).Value, 0.000001)
        Dim points = host.PhysicalOutputs().First(Function(o) o.Key = bracket).Value.Points
        ' The bracket centre is the midpoint of its extreme X points; for 0.2 clamped to 0.3048
        ' that is 0.1524, within 1e-6.
        Assert.Equal(clamped / 2, (points.Min(Function(p) p.X) + points.Max(Function(p) p.X)) / 2, 0.000001)
    End Sub

    ''' <summary>The shape is there with the defaults and is dropped once its guard fails.</summary>
    <Theory>
    <InlineData("LLA_MPM", "DimMLLA_A", 0.08, "Body")>
    <InlineData("LLA_MPM", "DimMLLA_A", 0.25, "LED")>
    <InlineData("LLA_MPM", "DimMLLA_MP_H2", 0.108712, "Bolt2")>
    <InlineData("LLA_MPM", "DimMLLA_MP_H2", 0.13, "MagnaPro3")>
    <InlineData("LLA_MPM", "DimMLLA_MP_H2", 0.15, "MagnaPro8")>
    <InlineData("LLA_PLM", "DimMLLA_A", 0.08, "Body")>
    <InlineData("LLA_PLM", "DimMLLA_A", 0.25, "LED")>
    <InlineData("LLA_OW", "DimMLLA_A", 0.08, "Body")>
    <InlineData("LLA_OW", "DimMLLA_A", 0.25, "LED")>
    <InlineData("LLA_OC", "DimMLLA_OC_B", 0.72, "Terminal2")>
    <InlineData("LLA_OC", "DimMLLA_OC_B", 0.15, "LED")>
    <InlineData("LLA_PM", "DimMLLA_PM_E", 0.85, "Connector4")>
    <InlineData("LLA_PM", "DimMLLA_A", 0.29, "LED")>
    <InlineData("LLA_PM", "DimMLLA_PM_B", 0.8, "Terminal2")>
    <InlineData("LLA_FC", "DimMLLA_FC_B", 0.34, "Mount")>
    <InlineData("LLA_EM", "DimMLLA_A5", 0, "Terminal2")>
    <InlineData("MLLA_PMK", "DimClampHeight", 0.025, "BotClampPlateA3")>
    Public Sub FailedGuard_DropsTheShape(className As String, name As String, value As Double, shape As String)
        ' The shape must exist with the defaults, so a row cannot pass merely because the shape
        ' never appears; keys are matched exactly, not by prefix.
        Assert.Contains(Place(className).PhysicalOutputs(), Function(o) o.Key = shape)
        Assert.DoesNotContain(Place(className, Inputs(name, value)).PhysicalOutputs(), Function(o) o.Key = shape)
    End Sub

    <Fact>
    Public Sub SwivelAndRoll_TurnThePortsWithTheBody()
        ' The angle is 0.5 rad; at s = 0 the expressions reduce to the unturned ports, for example
        ' CablePort1 Z = -0.027305 - 0.055753 = -0.083058, as in
        ' MLLA_OCS_CablePort1_SitsAtTheConduitEnd.
        Dim s = 0.5
        ' OCS turns about X at depth (CMHeight - Height)/2 = 0.027305; the conduit axis sits
        ' 0.055753 below it, the body top 0.027305.
        Dim host = Place("MLLA_OCS", Inputs("DimSwivelAngle", s))
        ' X is untouched because the turn is about X; with sin 0.5 = 0.479426 and cos 0.5 =
        ' 0.877583 the port lands at Y 0.026729 and Z -0.076233.
        AssertAt(host, "CablePort1", 0.329438, 0.055753 * Math.Sin(s), -0.027305 - 0.055753 * Math.Cos(s))
        AssertAt(host, "CablePort3", 0, 0.027305 * Math.Sin(s), -0.027305 - 0.027305 * Math.Cos(s))
        ' The normal turns by the same angle, from +Z toward -Y.
        AssertNormal(host, "CablePort3", 0, -Math.Sin(s), Math.Cos(s))
        ' OCW rolls the LED about X at CPHeight - CMHeight = -0.121412; the body top is
        ' Height - CPHeight = 0.028448 above.
        host = Place("MLLA_OCW", Inputs("DimLEDRotAngle", s))
        ' The LED roll leaves CablePort1 where the unrolled OCW puts it, so only CablePort3
        ' follows the angle.
        AssertAt(host, "CablePort1", 0.329438, 0, -0.121412)
        ' This offset lies above the pivot, so Y takes -sin and Z +cos; at s = 0, Z = -0.121412 +
        ' 0.028448 = -0.092964.
        AssertAt(host, "CablePort3", 0, -0.028448 * Math.Sin(s), -0.121412 + 0.028448 * Math.Cos(s))
        AssertNormal(host, "CablePort3", 0, -Math.Sin(s), Math.Cos(s))
    End Sub

    ''' <summary>
    ''' Builds the one-entry input map that most placements in this class use.
    ''' </summary>
    Private Shared Function Inputs(name As String, value As Double) As Dictionary(Of String, Double)
        Return New Dictionary(Of String, Double) From {{name, value}}
    End Function

    ''' <summary>
    ''' Places the class with one input set while pressing Return on any "Dimension Error" box
    ''' (polled every 100 ms for up to 20 s); shown tells whether one came up.
    ''' </summary>
    Private Shared Function PlaceClosingBoxes(className As String, name As String, value As Double, ByRef shown As Boolean) As SymbolHost
        ' Set once Place returns, telling the poller to stop.
        Dim placed As New ManualResetEventSlim()
        ' Started before Place so the poller is already watching when a box comes up during
        ' placement.
        Dim closer = Task.Run(Function()
                                  Dim found = False
                                  Dim watch = Stopwatch.StartNew()
                                  ' Wait(100) both paces the polling and returns True as soon as
                                  ' placed is set; the 20 s cap ends the loop in any case.
                                  While Not placed.Wait(100) AndAlso watch.Elapsed.TotalSeconds < 20
                                      ' xdotool prints one window id per line; each pass handles
                                      ' only the first visible window with that name.
                                      Dim id = Xdotool("search --onlyvisible --name ""Dimension Error""").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).FirstOrDefault()
                                      If id IsNot Nothing Then
                                          ' found stays True once any box has been seen, even if
                                          ' later passes find none.
                                          found = True
                                          Xdotool("key --window " & id & " Return")
                                      End If
                                  End While
                                  Return found
                              End Function)
        Dim host = Place(className, Inputs(name, value))
        placed.Set()
        ' Result blocks until the poller's current pass ends and it sees placed set.
        shown = closer.Result
        Return host
    End Function

    Private Shared Function Xdotool(arguments As String) As String
        ' Redirecting stdout needs UseShellExecute False; the xdotool command must be on the PATH.
        Using process = Diagnostics.Process.Start(New ProcessStartInfo("xdotool", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Reading to the end before WaitForExit keeps a full output pipe from blocking the
            ' child while this thread waits for it.
            Dim output = process.StandardOutput.ReadToEnd()
            process.WaitForExit()
            Return output
        End Using
    End Function

End Class
