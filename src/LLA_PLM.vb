' Builds a parametric 3D equipment symbol and manages its datum point and two cable ports. The
' solids are a long body with terminals at each end, plus two identical mounting assemblies placed
' at ±F/2 along X. ConstructOutputs reads the eleven dimension inputs and clamps F into the gap
' range. It then creates each solid around a local origin and moves it by a chained matrix: the
' piece's own offset from GetTransformationMatrix, optionally a pole frame, then a pad frame, then
' MatFromPole. EvaluateAssembly runs separately: it stores the occurrence in _equipment, which the
' cable-port routines need, then creates or re-places each output the user has not deleted or
' taken over. Most solids exist only while their size expression is positive, so the set of
' outputs depends on the inputs.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' VariableOutputs fits this class because ConstructOutputs sets many named outputs only inside If
''' blocks, so occurrences with different inputs can end up with different output sets.
''' </summary>
<CacheOption(CacheOptionType.Cached)> _
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class LLA_PLM
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Assigned at the start of EvaluateAssembly by casting Occurrence. The cable-port create and
    ''' evaluate routines read its Part.PartNumber and Matrix, so they depend on that assignment
    ''' having run first; ConstructOutputs never reads it.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' The index fixes the catalog part as input 1; the dimension inputs that follow use indexes 2
    ''' to 12, and those indexes define their order.
    ''' </summary>
    <InputCatalogPart(1)> _
   Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Upper bound for DimMLLA_P_F. ConstructOutputs lowers F to this value when F is larger, after
    ''' showing a message, so the defaults 0.3048 and 0.5334 set the permitted range.
    ''' </summary>
    <InputDoubleAttribute(2, "DimGapMax", "Mount Maximum Gap", 0.5334)> Public DimGapMax As InputDouble
    ''' <summary>
    ''' Lower bound for F. Its default equals F's own default, so an unchanged part sits exactly on
    ''' the bound: F &lt; DimGapMin is false and no message appears.
    ''' </summary>
    <InputDoubleAttribute(3, "DimGapMin", "Mount Minimum Gap", 0.3048)> Public DimGapMin As InputDouble
    ''' <summary>
    ''' Overall length along X. Body, Body2, LED and the terminals take their lengths and X offsets
    ''' from it. With the defaults, the Body length A − 2·H/1.7 − 2·(A − A/1.08)/12 is 0.719582 −
    ''' 0.0806824 − 0.0088837 ≈ 0.63002.
    ''' </summary>
    <InputDoubleAttribute(4, "DimMLLA_A", "Length", 0.719582)> Public DimMLLA_A As InputDouble
    ''' <summary>
    ''' Drives nearly every thickness and offset through fixed ratios such as H/1.8, H/1.5, H/36 and
    ''' H/72. With the default 0.06858, H/1.8 = 0.0381, H/1.5 = 0.04572, H − H/1.5 = 0.02286 and
    ''' H/72 = 0.0009525.
    ''' </summary>
    <InputDoubleAttribute(5, "DimMLLA_H", "Height", 0.06858)> Public DimMLLA_H As InputDouble
    ''' <summary>
    ''' With P_C it sets the pole plates, each spanning from P_C/2 to P_A/2 on one side of Y. That
    ''' is a width of (P_A − P_C)/2 ≈ 0.0250317 with the defaults.
    ''' </summary>
    <InputDoubleAttribute(6, "DimMLLA_P_A", "A", 0.1100074)> Public DimMLLA_P_A As InputDouble
    ''' <summary>
    ''' Y spacing of the bolt pairs. Bolt2/Bolt3, Bolt6/Bolt7 and Bolt8/Bolt9, and their second-pad
    ''' counterparts, sit at Y = ±P_B/2 (±0.0449961 with the default).
    ''' </summary>
    <InputDoubleAttribute(7, "DimMLLA_P_B", "B", 0.0899922)> Public DimMLLA_P_B As InputDouble
    ''' <summary>
    ''' Half of this value is the sweep radius of the revolved arcs, the Y offset of those arcs, and
    ''' a term subtracted in the Z of MatFromPole and of both cable ports.
    ''' </summary>
    <InputDoubleAttribute(8, "DimMLLA_P_C", "C", 0.059944)> Public DimMLLA_P_C As InputDouble
    ''' <summary>
    ''' Enters the vertical gap g = P_H − P_D − H (0.0083058 with the defaults) used by the mounts
    ''' and bolts. It also directly sets the lengths of Bolt2/Bolt3 (P_D/3) and Bolt5 (P_D/5.5).
    ''' </summary>
    <InputDoubleAttribute(9, "DimMLLA_P_D", "D", 0.0430022)> Public DimMLLA_P_D As InputDouble
    ''' <summary>
    ''' MatFromPole's Z simplifies to −P_H + H − P_C/2 − H/72. Pieces chained through MatToPole1 or
    ''' MatToPole2 add back P_H − H, so the pole plates and arcs stay at a fixed Z while the body
    ''' moves down as P_H grows.
    ''' </summary>
    <InputDoubleAttribute(10, "DimMLLA_P_H", "Pole Mount Height", 0.119888)> Public DimMLLA_P_H As InputDouble
    ''' <summary>
    ''' Width of Body; other widths are fixed fractions of it: W/1.75 for Body2, W/1.2 for Housing
    ''' and LED, W/1.6 for the mounts, and W/6 for the X length of the pole plates and arcs.
    ''' </summary>
    <InputDoubleAttribute(11, "DimMLLA_W", "Width", 0.157988)> Public DimMLLA_W As InputDouble
    ''' <summary>
    ''' Distance between the two mounting assemblies, centred at X = +F/2 (MatOnP1) and X = −F/2
    ''' (MatOnP2). ConstructOutputs overwrites this input with the nearer bound when it lies outside
    ''' [DimGapMin, DimGapMax].
    ''' </summary>
    <InputDoubleAttribute(12, "DimMLLA_P_F", "F", 0.3048)> Public DimMLLA_P_F As InputDouble

    ''' <summary>
    ''' Output 1; created at the local origin by CreateDatumPoint1 and kept there by
    ''' EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutputAttribute(1, "DatumPoint1")> _
    <CustomPropertyManagementAttribute("IJUADATUMSHAPE", CustomPropertyStatus.Read)> _
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Output 2; created by CreateCablePort1 and placed at X = +A/2 by EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutputAttribute(2, "CablePort1")> _
    <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadWrite)> _
    Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' Output 3; the counterpart of CablePort1, placed at X = −A/2 by EvaluateCablePort2.
    ''' </summary>
    <AssemblyOutputAttribute(3, "CablePort2")> _
     <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadWrite)> _
     Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs stores all of its solids in this aspect under fixed names. An output whose
    ''' If condition fails is simply not assigned on that pass.
    ''' </summary>
    <AspectAttribute("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Converts Euler angles to a unit quaternion (X = bank, Y = heading, Z = attitude, in
    ''' radians). It expands that into a rotation in slots 0–2, 4–6 and 8–10, with translation in
    ''' slots 12–14 and slot 15 = 1. Example: angles (0, π, 0) give Qy = 1 and Qx = Qz = Qw = 0, so
    ''' the rotation is diag(−1, 1, −1). Callers convert the Object result back to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object

        ' Half angles are used because a quaternion holds a rotation of θ as cos(θ/2) and
        ' sin(θ/2). For a heading of −π/2 this gives sinHeading = −√2/2 and cosHeading = √2/2.
        Dim sinHeading As Double = Math.Sin(eulerAngles.Y / 2.0)
        Dim cosHeading As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim sinAttitude As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim cosAttitude As Double = Math.Cos(eulerAngles.Z / 2.0)
        Dim sinBank As Double = Math.Sin(eulerAngles.X / 2.0)
        Dim cosBank As Double = Math.Cos(eulerAngles.X / 2.0)

        ' The two shared products are computed once and reused by Qx and Qw.
        Dim cosHeadingXcosAttitude As Double = cosHeading * cosAttitude
        Dim sinHeadingXsinAttitude As Double = sinHeading * sinAttitude
        ' Composes the three single-axis quaternions into one. For angles (0, 0, π/2) only the
        ' attitude terms are non-zero, giving Qz = Qw = √2/2 and Qx = Qy = 0.
        Dim Qx As Double = sinBank * cosHeadingXcosAttitude - cosBank * sinHeadingXsinAttitude
        Dim Qy As Double = cosBank * sinHeading * cosAttitude + sinBank * cosHeading * sinAttitude
        Dim Qz As Double = cosBank * cosHeading * sinAttitude - sinBank * sinHeading * cosAttitude
        Dim Qw As Double = cosBank * cosHeadingXcosAttitude + sinBank * sinHeadingXsinAttitude

        Dim matrix As New Matrix4X4
        ' Diagonal term Qw² + Qx² − Qy² − Qz². With Qz = Qw = √2/2 it is 0, and slot 1 = 2·Qw·Qz =
        ' 1 while slot 4 = −1, so a quarter-turn attitude sends slots 0–2 to (0, 1, 0).
        matrix.SetIndexValue(0, Qw * Qw + Qx * Qx - Qy * Qy - Qz * Qz)
        matrix.SetIndexValue(1, (2 * Qx * Qy) + (2 * Qw * Qz))
        matrix.SetIndexValue(2, (2 * Qx * Qz) - (2 * Qw * Qy))
        ' Slots 3, 7 and 11 stay 0 and slot 15 is 1, keeping the matrix a plain rigid transform
        ' with no projective part.
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, (2 * Qx * Qy) - (2 * Qw * Qz))
        matrix.SetIndexValue(5, Qw * Qw - Qx * Qx + Qy * Qy - Qz * Qz)
        matrix.SetIndexValue(6, (2 * Qy * Qz) + (2 * Qw * Qx))
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, (2 * Qx * Qz) + (2 * Qw * Qy))
        matrix.SetIndexValue(9, (2 * Qy * Qz) - (2 * Qw * Qx))
        matrix.SetIndexValue(10, Qw * Qw - Qx * Qx - Qy * Qy + Qz * Qz)
        matrix.SetIndexValue(11, 0)
        ' The translation goes into slots 12–14 and is not rotated by this matrix. The piece is
        ' turned about its own origin and then moved as a whole.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        ' Returned as Object, so each caller assigns it to a Matrix4X4 variable or wraps it in
        ' CType before multiplying.
        matrix.SetIndexValue(15, 1)

        Return matrix
    End Function

    ''' <summary>
    ''' Each block repeats one pattern. It computes a local offset and Euler angles, builds MatOnT1
    ''' and left-multiplies the enclosing frames. It then resets the helper's active matrix, builds
    ''' a solid centred on the local origin, and transforms it. Rectangular pieces are a closed
    ''' five-point profile in the local YZ plane swept along +X; cylinders come from the helper and
    ''' arcs from Revolution3d.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' All angles given to GetTransformationMatrix are in radians: π is a half turn and π/2 a
        ' quarter turn.
        Const PI As Double = Math.PI
        Try
            ' Set the outputs

            Dim geometryHelper As New SymbolGeometryHelper

            ' Each of these is replaced by a GetTransformationMatrix result before it is first
            ' used.
            Dim MatOnT1 As New Matrix4X4
            Dim MatFromPole As New Matrix4X4
            Dim MatOnP1 As New Matrix4X4
            Dim MatToPole1 As New Matrix4X4
            Dim MatOnP2 As New Matrix4X4
            Dim MatToPole2 As New Matrix4X4

            ' Scratch values reused by every block; each block sets both before building its
            ' matrix, so nothing leaks from the previous piece.
            Dim LocOnT As Vector
            Dim RotOnT As Vector
            Dim OutputGeometry As Geometry3d
            Dim Positions As Collection(Of Position)

            ' Base frame for all pieces. Z = −(P_H − P_D − H) − P_D − P_C/2 − H/72, which
            ' simplifies to −P_H + H − P_C/2 − H/72. With the defaults that is −0.051308 −
            ' 0.029972 − 0.0009525 = −0.0822325.
            LocOnT = New Vector(0, 0, -(DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) - DimMLLA_P_D.Value - (DimMLLA_P_C.Value / 2) - (DimMLLA_H.Value / 72))
            RotOnT = New Vector(0, 0, 0)

            'Translate and rotate pads to pole
            MatFromPole = GetTransformationMatrix(LocOnT, RotOnT)

            ' The message text is built before the clamp below, so it reports the value as
            ' entered, not the bound that replaces it.
            Dim Gapstr As String

            Gapstr = "The value for dimension F (" & Common.ConvertMToInch(DimMLLA_P_F.Value) & " inch) is invalid as per standard. F value should be between " & Common.ConvertMToInch(DimGapMin.Value) & " inch and " & Common.ConvertMToInch(DimGapMax.Value) & " inch."


            ' An out-of-range F is reported in a modal exclamation box and then replaced by the
            ' nearer bound. MatOnP1 and MatOnP2, built later, therefore use the clamped value.
            ' Example with the default bounds: F = 0.25 shows the message and continues with
            ' 0.3048.
            If DimMLLA_P_F.Value < DimGapMin.Value Then
                MsgBox(Gapstr, vbExclamation, "Dimension Error")
                DimMLLA_P_F.Value = DimGapMin.Value
            ElseIf DimMLLA_P_F.Value > DimGapMax.Value Then
                MsgBox(Gapstr, vbExclamation, "Dimension Error")
                DimMLLA_P_F.Value = DimGapMax.Value
            End If

            ' The condition is the Body length L itself: the full length A minus two Terminal2
            ' lengths (2·H/1.7) and two Terminal lengths (2·(A − A/1.08)/12). With the defaults L
            ' ≈ 0.63002; when A is too short for H, Body and Body2 are both skipped.
            If DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2 > 0 Then
                ' Starting at X = −L/2 and sweeping L along +X centres the body on X = 0. Z =
                ' −(H/1.8/2 + ((H − H/1.8) − (H − H/1.5))) = −(0.01905 + 0.00762) = −0.02667, so
                ' Body spans local Z −0.04572 to −0.00762.
                LocOnT = New Vector(-((DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2) / 2), 0, -((DimMLLA_H.Value / 1.8) / 2 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))))
                RotOnT = New Vector(0, 0, 0)

                'Translate and rotate boxes on terminal
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                ' MatFromPole goes on the left so the piece offset is expressed inside the base
                ' frame. Every later block keeps this order, which matters where rotations are
                ' present.
                MatOnT1 = (MatFromPole * MatOnT1)

                ' Resets the helper's active matrix before each piece so no placement from an
                ' earlier piece carries over. The only placement comes from the Transform call
                ' that follows.
                geometryHelper.SetActiveMatrix(New Matrix4X4)

                Positions = New Collection(Of Position)
                ' Closed rectangle W wide in Y and H/1.8 high in Z, centred on the origin. The
                ' fifth point repeats the first so the LineString3d closes.
                Positions.Add(New Position(0, -(DimMLLA_W.Value / 2), -(DimMLLA_H.Value / 1.8) / 2, False))
                Positions.Add(New Position(0, (DimMLLA_W.Value / 2), -(DimMLLA_H.Value / 1.8) / 2, False))
                Positions.Add(New Position(0, (DimMLLA_W.Value / 2), (DimMLLA_H.Value / 1.8) / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_W.Value / 2), (DimMLLA_H.Value / 1.8) / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_W.Value / 2), -(DimMLLA_H.Value / 1.8) / 2, False))
                ' Sweeps the profile L along +X from the shifted start; the True argument asks for
                ' a capped, closed solid.
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                ' Every output key is a distinct literal, so each piece lands in its own slot of
                ' the aspect.
                SimplePhysical.Outputs("Body") = OutputGeometry
            End If


            ' Same length test and X span as Body. Z = −((H − H/1.8) − (H − H/1.5))/2 = −0.00381,
            ' and the profile is W/1.75 ≈ 0.09028 wide by 0.00762 high. Body2 therefore spans Z
            ' −0.00762 to 0, directly on top of Body.
            If DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2 > 0 Then
                LocOnT = New Vector(-((DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2) / 2), 0, -(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatFromPole * MatOnT1)

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -((DimMLLA_W.Value) / 1.75) / 2, -((((DimMLLA_H.Value - DimMLLA_H.Value / 1.8) - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_W.Value) / 1.75) / 2, -((((DimMLLA_H.Value - DimMLLA_H.Value / 1.8) - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_W.Value) / 1.75) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8) - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_W.Value) / 1.75) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8) - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_W.Value) / 1.75) / 2, -((((DimMLLA_H.Value - DimMLLA_H.Value / 1.8) - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Body2") = OutputGeometry
            End If

            ' H·1.8 > 0 holds whenever H > 0. The housing is 1.8·H = 0.123444 long and starts at
            ' A/2 − 1.5·H/1.7 − 1.8·H ≈ 0.17584, so it ends at A/2 − 1.5·H/1.7 ≈ 0.29928.
            If DimMLLA_H.Value * 1.8 > 0 Then
                ' Z = −((H − H/1.5)/1.5/2 + H/1.5) = −(0.00762 + 0.04572) = −0.05334. With a
                ' profile 0.01524 high the housing spans −0.06096 to −0.04572, so its top meets
                ' Body's bottom face.
                LocOnT = New Vector(-DimMLLA_H.Value * 1.8 + DimMLLA_A.Value / 2 - DimMLLA_H.Value / 1.7 * 1.5, 0, -(((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2 + DimMLLA_H.Value / 1.5))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatFromPole * MatOnT1)

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, -(((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_W.Value / 1.2) / 2, -(((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_W.Value / 1.2) / 2, ((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, ((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, -(((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_H.Value * 1.8), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Housing") = OutputGeometry
            End If


            ' The LED length is A − 1.8·2.3·H = 0.719582 − 0.2839212 ≈ 0.43566. It starts at X =
            ' −A/2 + 1.5·H/1.7 ≈ −0.29928, mirroring where Housing ends, and reaches ≈ 0.13638,
            ' short of Housing's start at 0.17584.
            If DimMLLA_A.Value - DimMLLA_H.Value * 1.8 * 2.3 > 0 Then
                ' Z = (H − H/1.5)/2 − H = 0.01143 − 0.06858 = −0.05715. With a profile 0.02286
                ' high the LED spans −0.06858 to −0.04572, touching Body's bottom like Housing.
                LocOnT = New Vector(-(DimMLLA_A.Value / 2) + DimMLLA_H.Value / 1.7 * 1.5, 0, (((DimMLLA_H.Value - (DimMLLA_H.Value) / 1.5)) / 2) - DimMLLA_H.Value)
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatFromPole * MatOnT1)

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, -(((DimMLLA_H.Value - (DimMLLA_H.Value) / 1.5)) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_W.Value / 1.2) / 2, -(((DimMLLA_H.Value - (DimMLLA_H.Value) / 1.5)) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_W.Value / 1.2) / 2, (((DimMLLA_H.Value - (DimMLLA_H.Value) / 1.5)) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, (((DimMLLA_H.Value - (DimMLLA_H.Value) / 1.5)) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, -(((DimMLLA_H.Value - (DimMLLA_H.Value) / 1.5)) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_A.Value - DimMLLA_H.Value * 1.8 * 2.3), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("LED") = OutputGeometry
            End If

            ' Create Termination Pads

            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then
                ' The guard (A − A/1.08)/12 (≈ 0.0044419 with the defaults) is positive for any
                ' positive A. Terminal sits at X = +L/2, Body's end, and Z = −(H/1.8 + 0.00762)/2
                ' = −0.02286, the mid-height of Body and Body2 together.
                LocOnT = New Vector((DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2) / 2, 0, -((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2)
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatFromPole * MatOnT1)

                geometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius equals the half-height of the stacked bodies (0.02286), so the pad
                ' covers their combined end face; the length is (A − A/1.08)/12.
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                OutputGeometry.Transform(MatOnT1)

                ' Terminal and Terminal3 share one guard, so they are present or absent together.
                SimplePhysical.Outputs("Terminal") = OutputGeometry

            End If

            ' Terminal2 sits at the outer end X = +A/2 and is turned π about Y, giving rotation
            ' diag(−1, 1, −1). The gap from Body's end is A/2 − L/2 = H/1.7 + (A − A/1.08)/12 ≈
            ' 0.04478. That is exactly Terminal2's length H/1.7 ≈ 0.04034 plus Terminal's length.
            If DimMLLA_H.Value / 1.7 > 0 Then
                ' Z works out to −(0.04572/1.5/2 + 0.04572/6) = −(0.01524 + 0.00762) = −0.02286,
                ' the same axis height as Terminal.
                LocOnT = New Vector((DimMLLA_A.Value / 2), 0, -((((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 + ((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6)))
                RotOnT = New Vector(0, PI, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatFromPole * MatOnT1)

                geometryHelper.SetActiveMatrix(New Matrix4X4)
                ' Radius is the stacked body height 0.04572 divided by 1.5 and halved, i.e.
                ' 0.01524, so Terminal2 is narrower than Terminal.
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / (1.5) / 2, DimMLLA_H.Value / 1.7)
                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Terminal2") = OutputGeometry

            End If
            ' Counterpart of Terminal at X = −L/2. The π turn about Y reverses its local X and Z
            ' compared with Terminal, which is unrotated.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then
                LocOnT = New Vector(-((DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2) / 2), 0, -((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2)
                RotOnT = New Vector(0, PI, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatFromPole * MatOnT1)

                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Terminal3") = OutputGeometry

            End If

            ' Counterpart of Terminal2 at X = −A/2, left unrotated where Terminal2 is turned. The
            ' two ends mirror each other the same way as Terminal and Terminal3.
            If DimMLLA_H.Value / 1.7 > 0 Then
                LocOnT = New Vector(-(DimMLLA_A.Value / 2), 0, -((((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 + ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatFromPole * MatOnT1)

                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, (((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2, DimMLLA_H.Value / 1.7)
                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Terminal4") = OutputGeometry

            End If

            ' Frame of the first mounting assembly, offset +F/2 along X. It is built after the F
            ' clamp so it uses the clamped value. Every piece from Bolt to Pole3 is multiplied by
            ' it and then by MatFromPole.
            LocOnT = New Vector((DimMLLA_P_F.Value) / 2, 0, 0)
            RotOnT = New Vector(0, 0, 0)
            MatOnP1 = GetTransformationMatrix(LocOnT, RotOnT)

            ' CABLE WRAPPING PART OF PLM
            If (DimMLLA_H.Value * 1.7 > 0) Then
                ' With k = (H − H/1.8) − (H − H/1.5) + H/18 = 0.01143 and g = P_H − P_D − H =
                ' 0.0083058, Z = (k/2 + g)/2 − k/2 ≈ 0.0012954. Mount2 and Mount3 share this
                ' centre height. The Y offset is half of the length 1.7·H, i.e. −0.058293.
                LocOnT = New Vector(0, -((DimMLLA_H.Value * 1.7) / 2), (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2 - ((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2))
                RotOnT = New Vector(0, 0, PI / 2)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                ' Radius g/2 (0.0041529 with the defaults) and length 1.7·H = 0.116586. The
                ' quarter-turn attitude above sends slots 0–2 of the rotation to (0, 1, 0).
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), DimMLLA_H.Value * 1.7)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt") = OutputGeometry
            End If
            ' Bolt2 and Bolt3 sit at Y = ±P_B/2, with radius H/24 = 0.0028575 and length P_D/3 ≈
            ' 0.0143341. The −π/2 heading sends slots 0–2 of the rotation to (0, 0, 1).
            If DimMLLA_P_D.Value / 3 > 0 Then
                ' Z = P_H − H − P_D/4 = 0.051308 − 0.01075055 ≈ 0.04055745 with the defaults.
                LocOnT = New Vector(0, (DimMLLA_P_B.Value / 2), -(DimMLLA_P_D.Value / 2) / 2 - DimMLLA_H.Value + DimMLLA_P_H.Value)
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 12) / 2, DimMLLA_P_D.Value / 3)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt2") = OutputGeometry
            End If
            ' Counterpart of Bolt2 on the −Y side; the rest of the calculation is identical.
            If DimMLLA_P_D.Value / 3 > 0 Then
                LocOnT = New Vector(0, -DimMLLA_P_B.Value / 2, -(DimMLLA_P_D.Value / 2) / 2 - DimMLLA_H.Value + DimMLLA_P_H.Value)
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 12) / 2, DimMLLA_P_D.Value / 3)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt3") = OutputGeometry
            End If

            ' Centred in Y at Z = H/36 + g = 0.001905 + 0.0083058 = 0.0102108, with radius H/12 =
            ' 0.005715 and length H/16 ≈ 0.0042863.
            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, 0, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value))
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 6 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt4") = OutputGeometry
            End If
            ' Same position as Bolt4, but with radius H/24 and length P_D/5.5 ≈ 0.0078186. It is
            ' guarded by P_D because its length comes from P_D.
            If DimMLLA_P_D.Value / 5.5 > 0 Then
                LocOnT = New Vector(0, 0, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value))
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 12 / 2, DimMLLA_P_D.Value / 5.5)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt5") = OutputGeometry
            End If

            ' Bolt6 and Bolt7 sit at Y = ±P_B/2 and Z = H/36 + g + P_D = H/36 + P_H − H ≈
            ' 0.053213, with radius H/16 ≈ 0.0042863 and length H/16.
            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, DimMLLA_P_B.Value / 2, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + DimMLLA_P_D.Value)
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt6") = OutputGeometry
            End If

            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, -DimMLLA_P_B.Value / 2, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + DimMLLA_P_D.Value)
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt7") = OutputGeometry
            End If
            ' Bolt8 and Bolt9 sit 2·H/36 + H/16 ≈ 0.0080963 below Bolt6 and Bolt7, at Z ≈
            ' 0.0451168. They use the wider radius H/12 of Bolt4.
            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, DimMLLA_P_B.Value / 2, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + DimMLLA_P_D.Value - ((DimMLLA_H.Value / 36) * 2) - (DimMLLA_H.Value / 16))
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 6 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt8") = OutputGeometry
            End If

            ' Counterpart of Bolt8 on the −Y side.
            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, -DimMLLA_P_B.Value / 2, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + DimMLLA_P_D.Value - ((DimMLLA_H.Value / 36) * 2) - (DimMLLA_H.Value / 16))
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 6 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt9") = OutputGeometry
            End If


            ' LED POLE
            LocOnT = New Vector(0, 0, -DimMLLA_H.Value + DimMLLA_P_H.Value)
            RotOnT = New Vector(0, 0, 0)
            ' Pole frame at Z = P_H − H (0.051308) inside the pad frame. Added to MatFromPole's
            ' −P_H + H − P_C/2 − H/72, the P_H and H terms cancel. Pieces chained through it
            ' therefore sit at Z = −P_C/2 − H/72 plus their own local offset, whatever P_H is.
            MatToPole1 = GetTransformationMatrix(LocOnT, RotOnT)

            ' Plate H/36 (0.001905) thick and W/6 ≈ 0.026331 long, centred on X by its −W/12
            ' start. Its Y centre is (P_A/2 − P_C/2)/2 − P_A/2 ≈ −0.0424879 and its width (P_A −
            ' P_C)/2, so it spans Y from −P_A/2 to −P_C/2.
            If DimMLLA_W.Value / 6 > 0 Then
                ' Z = −H/72 with a profile H/36 high puts the plate from −H/36 to 0 in the pole
                ' frame; Pole4 is its twin from 0 to +H/36.
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, ((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2) - DimMLLA_P_A.Value / 2, -(DimMLLA_H.Value / 36) / 2)
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                ' Built innermost first: the plate offset, then MatToPole1, MatOnP1 and
                ' MatFromPole, each multiplied on the left of the previous product.
                MatOnT1 = (MatToPole1 * MatOnT1)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)

                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, -(DimMLLA_H.Value / 36) / 2, False))
                ' The sweep length W/6 equals the arcs' profile length in local Z, so plates and
                ' arcs share one extent.
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Pole10") = OutputGeometry
            End If

            ' Twin of Pole10 on the same −Y span, one plate thickness higher.
            If (DimMLLA_W.Value / 6 > 0) Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, ((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2) - DimMLLA_P_A.Value / 2, (DimMLLA_H.Value / 36) / 2)
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatToPole1 * MatOnT1)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)

                Positions.Add(New Position(0, (-(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (-(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (-(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (-(DimMLLA_H.Value / 36) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Pole4") = OutputGeometry
            End If

            ' Pole5, Pole6 and Pole7 and their second-pad counterparts have no guard, so they are
            ' created for every set of inputs. The −P_C/2 Y offset cancels the revolve centre at
            ' local Y = +P_C/2, putting the axis on the pole frame's centre line.
            LocOnT = New Vector(0, -DimMLLA_P_C.Value / 2, 0)
            RotOnT = New Vector(0, -PI / 2, 0)
            MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
            MatOnT1 = (MatToPole1 * MatOnT1)
            MatOnT1 = (MatOnP1 * MatOnT1)
            MatOnT1 = (MatFromPole * MatOnT1)
            geometryHelper.SetActiveMatrix(New Matrix4X4)
            Positions = New Collection(Of Position)

            ' Profile is H/36 wide in local Y and W/6 long in local Z, centred on the origin.
            ' These Position calls pass no fourth argument, unlike the rectangle profiles.
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            ' Revolves the rectangle about an axis along (0, 0, 1) through (0, P_C/2, 0), sweeping
            ' π. The profile centre lies P_C/2 (0.029972) from that axis, so Pole5 is a half ring
            ' of that radius.
            OutputGeometry = New Revolution3d(New LineString3d(Positions), New Vector(0, 0, 1), New Position(0, (DimMLLA_P_C.Value / 2), 0), PI, True)
            OutputGeometry.Transform(MatOnT1)
            SimplePhysical.Outputs("Pole5") = OutputGeometry

            ' Same profile swept only π/3. The +π/2 heading sends slots 0–2 to (0, 0, −1), where
            ' Pole5's −π/2 gives (0, 0, 1).
            LocOnT = New Vector(0, -DimMLLA_P_C.Value / 2, 0)
            RotOnT = New Vector(0, PI / 2, 0)
            MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
            MatOnT1 = (MatToPole1 * MatOnT1)
            MatOnT1 = (MatOnP1 * MatOnT1)
            MatOnT1 = (MatFromPole * MatOnT1)
            geometryHelper.SetActiveMatrix(New Matrix4X4)
            Positions = New Collection(Of Position)

            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            OutputGeometry = New Revolution3d(New LineString3d(Positions), New Vector(0, 0, 1), New Position(0, (DimMLLA_P_C.Value / 2), 0), PI / 3, True)
            OutputGeometry.Transform(MatOnT1)
            SimplePhysical.Outputs("Pole6") = OutputGeometry

            ' Adds a π attitude to Pole6's heading. Compared with Pole6, slots 0–2 stay (0, 0, −1)
            ' while the other two axes are negated (slots 4–6 become (0, −1, 0)). Because Y is
            ' negated, the revolve centre at local Y = +P_C/2 maps to −P_C/2, and the +P_C/2
            ' offset brings it back to the frame centre.
            LocOnT = New Vector(0, (DimMLLA_P_C.Value / 2), 0)
            RotOnT = New Vector(0, PI / 2, PI)
            MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
            MatOnT1 = (MatToPole1 * MatOnT1)
            MatOnT1 = (MatOnP1 * MatOnT1)
            MatOnT1 = (MatFromPole * MatOnT1)
            geometryHelper.SetActiveMatrix(New Matrix4X4)
            Positions = New Collection(Of Position)

            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            OutputGeometry = New Revolution3d(New LineString3d(Positions), New Vector(0, 0, 1), New Position(0, (DimMLLA_P_C.Value / 2), 0), PI / 3, True)
            OutputGeometry.Transform(MatOnT1)
            SimplePhysical.Outputs("Pole7") = OutputGeometry

            ' Counterpart of Pole4 on the +Y side. Its Y centre −(P_A/2 − P_C/2)/2 + P_A/2 ≈
            ' 0.0424879 spans P_C/2 to P_A/2, at Z = +H/72; Pole9 is its twin at −H/72.
            If DimMLLA_W.Value / 6 > 0 Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, -((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2) + DimMLLA_P_A.Value / 2, (DimMLLA_H.Value / 36) / 2)
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatToPole1 * MatOnT1)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)

                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, DimMLLA_H.Value / 36 / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, DimMLLA_H.Value / 36 / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, -(DimMLLA_H.Value / 36) / 2, False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Pole8") = OutputGeometry
            End If


            ' Lower plate on the +Y side, completing the four plates around the arcs on the first
            ' pad.
            If (DimMLLA_W.Value / 6 > 0) Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, -((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2) + DimMLLA_P_A.Value / 2, (-(DimMLLA_H.Value / 36) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatToPole1 * MatOnT1)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)

                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, DimMLLA_H.Value / 36 / 2, False))
                Positions.Add(New Position(0, (-(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), DimMLLA_H.Value / 36 / 2, False))
                Positions.Add(New Position(0, (-(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (-(DimMLLA_H.Value / 36) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Pole9") = OutputGeometry
            End If

            ' Block W/1.6 ≈ 0.0987425 wide, g high and 1.05·H = 0.072009 long, centred on X. Its
            ' centre Z = g/2 fills local Z 0 to g, so its base lies in the same plane as Body2's
            ' top. It is not chained through MatToPole1.
            If DimMLLA_H.Value * 1.05 > 0 Then
                LocOnT = New Vector(-((DimMLLA_H.Value * 1.05) / 2), 0, ((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                ' Half-height of the profile is g/2, matching the g/2 centre offset so the block
                ' starts exactly at Z = 0.
                Positions.Add(New Position(0, -((DimMLLA_W.Value) / 1.6) / 2, -((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_W.Value) / 1.6) / 2, -((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_W.Value) / 1.6) / 2, ((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                Positions.Add(New Position(0, -((DimMLLA_W.Value) / 1.6) / 2, ((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                Positions.Add(New Position(0, -((DimMLLA_W.Value) / 1.6) / 2, -((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_H.Value * 1.05), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Mount") = OutputGeometry
            End If

            ' Side plate H/12 = 0.005715 thick at Y = H/24 + W/3.2 ≈ 0.0522288. Its inner face, at
            ' W/3.2 ≈ 0.0493713, meets Mount's side. Its height is k/2 + g ≈ 0.0140208, centred at
            ' ≈ 0.0012954 like Bolt.
            If DimMLLA_H.Value * 1.05 > 0 Then
                LocOnT = New Vector(-(DimMLLA_H.Value * 1.05) / 2, ((DimMLLA_H.Value / 12) / 2) + ((DimMLLA_W.Value) / 1.6) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2 - ((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_H.Value) / 12) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), ((DimMLLA_H.Value * 1.05)), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Mount2") = OutputGeometry
            End If
            ' Counterpart of Mount2 at negative Y with the same size and height.
            If DimMLLA_H.Value * 1.05 > 0 Then
                LocOnT = New Vector(-(DimMLLA_H.Value * 1.05) / 2, -((((DimMLLA_H.Value / 12) / 2) + ((DimMLLA_W.Value) / 1.6) / 2)), (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2 - ((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_H.Value) / 12) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), ((DimMLLA_H.Value * 1.05)), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Mount3") = OutputGeometry
            End If
            ' Upright strip H/36 thick in Y and P_D − P_C/2.4 ≈ 0.0180255 tall, at Y = P_C/3.84 ≈
            ' 0.0156104. Its Z centre g + (P_D − P_C/2.4)/2 puts its base at Z = g, the top of
            ' Mount.
            If DimMLLA_W.Value / 6 > 0 Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, (DimMLLA_P_C.Value / 3.84), (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Pole") = OutputGeometry
            End If

            ' Counterpart of Pole at Y = −P_C/3.84.
            If DimMLLA_W.Value / 6 > 0 Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, -(DimMLLA_P_C.Value / 3.84), (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Pole2") = OutputGeometry
            End If

            ' Flat strip P_C/1.9 ≈ 0.0315495 wide and H/36 thick. Its centre Z = H/72 + g puts its
            ' base at Z = g, on top of Mount.
            If DimMLLA_W.Value / 6 > 0 Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, 0, (DimMLLA_H.Value / 36) / 2 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP1 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -((DimMLLA_P_C.Value / 1.9) / 2), -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, ((DimMLLA_P_C.Value / 1.9) / 2), -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, ((DimMLLA_P_C.Value / 1.9) / 2), (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_P_C.Value / 1.9) / 2), (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_P_C.Value / 1.9) / 2), -(DimMLLA_H.Value / 36) / 2, False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Pole3") = OutputGeometry
            End If

            ' Second mounting frame at X = −F/2. The blocks below repeat the first pad's pieces
            ' with MatOnP2 in place of MatOnP1, under new names (Bolt10–Bolt18, Pole11–Pole20,
            ' Mount4–Mount6). A change to one pad's geometry normally has to be repeated in the
            ' other.
            LocOnT = New Vector(-DimMLLA_P_F.Value / 2, 0, 0)
            RotOnT = New Vector(0, 0, 0)
            MatOnP2 = GetTransformationMatrix(LocOnT, RotOnT)

            ' Counterpart of Bolt; same size, offset and quarter-turn attitude.
            If (DimMLLA_H.Value * 1.7 > 0) Then
                LocOnT = New Vector(0, -((DimMLLA_H.Value * 1.7) / 2), (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2 - ((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2))
                RotOnT = New Vector(0, 0, PI / 2)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), DimMLLA_H.Value * 1.7)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt10") = OutputGeometry
            End If
            ' Counterpart of Bolt2 at +P_B/2.
            If DimMLLA_P_D.Value / 3 > 0 Then
                LocOnT = New Vector(0, (DimMLLA_P_B.Value / 2), -(DimMLLA_P_D.Value / 2) / 2 - DimMLLA_H.Value + DimMLLA_P_H.Value)
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 12) / 2, DimMLLA_P_D.Value / 3)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt11") = OutputGeometry
            End If
            ' Counterpart of Bolt3 at −P_B/2.
            If DimMLLA_P_D.Value / 3 > 0 Then
                LocOnT = New Vector(0, -DimMLLA_P_B.Value / 2, -(DimMLLA_P_D.Value / 2) / 2 - DimMLLA_H.Value + DimMLLA_P_H.Value)
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 12) / 2, DimMLLA_P_D.Value / 3)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt12") = OutputGeometry
            End If

            ' Counterpart of Bolt4 at Z = H/36 + g.
            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, 0, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value))
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 6 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt13") = OutputGeometry
            End If
            ' Counterpart of Bolt5, guarded by P_D because its length is P_D/5.5.
            If DimMLLA_P_D.Value / 5.5 > 0 Then
                LocOnT = New Vector(0, 0, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value))
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 12 / 2, DimMLLA_P_D.Value / 5.5)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt14") = OutputGeometry
            End If

            ' Counterpart of Bolt6 at +P_B/2, Z = H/36 + P_H − H.
            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, DimMLLA_P_B.Value / 2, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + DimMLLA_P_D.Value)
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt15") = OutputGeometry
            End If

            ' Counterpart of Bolt7 at −P_B/2.
            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, -DimMLLA_P_B.Value / 2, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + DimMLLA_P_D.Value)
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt16") = OutputGeometry
            End If
            ' Counterpart of Bolt8, 2·H/36 + H/16 below Bolt15.
            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, DimMLLA_P_B.Value / 2, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + DimMLLA_P_D.Value - ((DimMLLA_H.Value / 36) * 2) - (DimMLLA_H.Value / 16))
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 6 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt17") = OutputGeometry
            End If

            ' Counterpart of Bolt9 on the −Y side.
            If DimMLLA_H.Value / 16 > 0 Then
                LocOnT = New Vector(0, -DimMLLA_P_B.Value / 2, DimMLLA_H.Value / 36 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + DimMLLA_P_D.Value - ((DimMLLA_H.Value / 36) * 2) - (DimMLLA_H.Value / 16))
                RotOnT = New Vector(0, -PI / 2, 0)

                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                OutputGeometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 6 / 2, DimMLLA_H.Value / 16)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Bolt18") = OutputGeometry
            End If

            ' LED POLE
            LocOnT = New Vector(0, 0, -DimMLLA_H.Value + DimMLLA_P_H.Value)
            RotOnT = New Vector(0, 0, 0)
            ' Pole frame for the second pad at the same Z = P_H − H as MatToPole1. Its plates and
            ' arcs are chained through it, then through MatOnP2 and MatFromPole.
            MatToPole2 = GetTransformationMatrix(LocOnT, RotOnT)

            ' Plate on the −Y span at Z = +H/72, matching Pole4. Pole20 supplies the −H/72 plate
            ' on this span, matching Pole10.
            If DimMLLA_W.Value / 6 > 0 Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, ((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2) - DimMLLA_P_A.Value / 2, (DimMLLA_H.Value / 36) / 2)
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatToPole2 * MatOnT1)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)

                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, -(DimMLLA_H.Value / 36) / 2, False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Pole14") = OutputGeometry
            End If

            ' Counterpart of Pole5: unguarded, swept π about the axis through (0, P_C/2, 0), with
            ' a −π/2 heading.
            LocOnT = New Vector(0, -DimMLLA_P_C.Value / 2, 0)
            RotOnT = New Vector(0, -PI / 2, 0)
            MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
            MatOnT1 = (MatToPole2 * MatOnT1)
            MatOnT1 = (MatOnP2 * MatOnT1)
            MatOnT1 = (MatFromPole * MatOnT1)
            geometryHelper.SetActiveMatrix(New Matrix4X4)
            Positions = New Collection(Of Position)

            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            OutputGeometry = New Revolution3d(New LineString3d(Positions), New Vector(0, 0, 1), New Position(0, (DimMLLA_P_C.Value / 2), 0), PI, True)
            OutputGeometry.Transform(MatOnT1)
            SimplePhysical.Outputs("Pole15") = OutputGeometry

            ' Counterpart of Pole6: swept π/3 with a +π/2 heading.
            LocOnT = New Vector(0, -DimMLLA_P_C.Value / 2, 0)
            RotOnT = New Vector(0, PI / 2, 0)
            MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
            MatOnT1 = (MatToPole2 * MatOnT1)
            MatOnT1 = (MatOnP2 * MatOnT1)
            MatOnT1 = (MatFromPole * MatOnT1)
            geometryHelper.SetActiveMatrix(New Matrix4X4)
            Positions = New Collection(Of Position)

            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            OutputGeometry = New Revolution3d(New LineString3d(Positions), New Vector(0, 0, 1), New Position(0, (DimMLLA_P_C.Value / 2), 0), PI / 3, True)
            OutputGeometry.Transform(MatOnT1)
            SimplePhysical.Outputs("Pole16") = OutputGeometry

            ' Counterpart of Pole7: +P_C/2 offset with the added π attitude.
            LocOnT = New Vector(0, (DimMLLA_P_C.Value / 2), 0)
            RotOnT = New Vector(0, PI / 2, PI)
            MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
            MatOnT1 = (MatToPole2 * MatOnT1)
            MatOnT1 = (MatOnP2 * MatOnT1)
            MatOnT1 = (MatFromPole * MatOnT1)
            geometryHelper.SetActiveMatrix(New Matrix4X4)
            Positions = New Collection(Of Position)

            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, (DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -(DimMLLA_W.Value / 6) / 2))
            OutputGeometry = New Revolution3d(New LineString3d(Positions), New Vector(0, 0, 1), New Position(0, (DimMLLA_P_C.Value / 2), 0), PI / 3, True)
            OutputGeometry.Transform(MatOnT1)
            SimplePhysical.Outputs("Pole17") = OutputGeometry

            ' Counterpart of Pole8 on the +Y span at +H/72.
            If (DimMLLA_W.Value / 6 > 0) Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, -((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2) + DimMLLA_P_A.Value / 2, (DimMLLA_H.Value / 36) / 2)
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatToPole2 * MatOnT1)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)

                Positions.Add(New Position(0, (-(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (-(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, (-(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2), (-(DimMLLA_H.Value / 36) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Pole18") = OutputGeometry
            End If

            ' Counterpart of Pole9 on the +Y span at −H/72.
            If (DimMLLA_W.Value / 6 > 0) Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, -((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2) + DimMLLA_P_A.Value / 2, (-(DimMLLA_H.Value / 36) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatToPole2 * MatOnT1)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)

                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, DimMLLA_H.Value / 36 / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, DimMLLA_H.Value / 36 / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (-(DimMLLA_H.Value / 36) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Pole19") = OutputGeometry
            End If

            ' Lower plate on the −Y span, matching Pole10.
            If (DimMLLA_W.Value / 6 > 0) Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, ((DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2) - DimMLLA_P_A.Value / 2, (-(DimMLLA_H.Value / 36) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatToPole2 * MatOnT1)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)

                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (-(DimMLLA_H.Value / 36) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, DimMLLA_H.Value / 36 / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, DimMLLA_H.Value / 36 / 2, False))
                Positions.Add(New Position(0, -(DimMLLA_P_A.Value / 2 - DimMLLA_P_C.Value / 2) / 2, (-(DimMLLA_H.Value / 36) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                OutputGeometry.Transform(MatOnT1)
                SimplePhysical.Outputs("Pole20") = OutputGeometry
            End If

            ' Counterpart of Mount, filling local Z 0 to g under the second pad.
            If DimMLLA_H.Value * 1.05 > 0 Then
                LocOnT = New Vector(-((DimMLLA_H.Value * 1.05) / 2), 0, ((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -((DimMLLA_W.Value) / 1.6) / 2, -((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_W.Value) / 1.6) / 2, -((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_W.Value) / 1.6) / 2, ((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                Positions.Add(New Position(0, -((DimMLLA_W.Value) / 1.6) / 2, ((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                Positions.Add(New Position(0, -((DimMLLA_W.Value) / 1.6) / 2, -((DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_H.Value * 1.05), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Mount4") = OutputGeometry
            End If

            ' Counterpart of Mount2 at +Y, inner face on Mount4's side.
            If DimMLLA_H.Value * 1.05 > 0 Then
                LocOnT = New Vector(-(DimMLLA_H.Value * 1.05) / 2, ((DimMLLA_H.Value / 12) / 2) + ((DimMLLA_W.Value) / 1.6) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2 - ((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_H.Value) / 12) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_H.Value * 1.05), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Mount5") = OutputGeometry
            End If
            ' Counterpart of Mount3 at −Y.
            If DimMLLA_H.Value * 1.05 > 0 Then
                LocOnT = New Vector(-(DimMLLA_H.Value * 1.05) / 2, -((((DimMLLA_H.Value / 12) / 2) + ((DimMLLA_W.Value) / 1.6) / 2)), (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2 - ((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                Positions.Add(New Position(0, ((DimMLLA_H.Value) / 12) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_H.Value) / 12) / 2, (-(((DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2) + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value)) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_H.Value * 1.05), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Mount6") = OutputGeometry
            End If
            ' Counterpart of Pole, upright on Mount4 at Y = +P_C/3.84.
            If DimMLLA_W.Value / 6 > 0 Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, (DimMLLA_P_C.Value / 3.84), (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Pole11") = OutputGeometry
            End If

            ' Counterpart of Pole2 at Y = −P_C/3.84.
            If DimMLLA_W.Value / 6 > 0 Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, -(DimMLLA_P_C.Value / 3.84), (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) + ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, (DimMLLA_H.Value / 36) / 2, ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, ((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                Positions.Add(New Position(0, -(DimMLLA_H.Value / 36) / 2, -((DimMLLA_P_D.Value - DimMLLA_P_C.Value / 2.4) / 2), False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Pole12") = OutputGeometry
            End If

            ' Counterpart of Pole3, lying flat on Mount4 with its base at Z = g.
            If DimMLLA_W.Value / 6 > 0 Then
                LocOnT = New Vector(-(DimMLLA_W.Value / 6) / 2, 0, DimMLLA_H.Value / 36 / 2 + (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value))
                RotOnT = New Vector(0, 0, 0)
                MatOnT1 = GetTransformationMatrix(LocOnT, RotOnT)
                MatOnT1 = (MatOnP2 * MatOnT1)
                MatOnT1 = (MatFromPole * MatOnT1)
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Positions = New Collection(Of Position)
                Positions.Add(New Position(0, -((DimMLLA_P_C.Value / 1.9) / 2), -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, ((DimMLLA_P_C.Value / 1.9) / 2), -(DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, ((DimMLLA_P_C.Value / 1.9) / 2), (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_P_C.Value / 1.9) / 2), (DimMLLA_H.Value / 36) / 2, False))
                Positions.Add(New Position(0, -((DimMLLA_P_C.Value / 1.9) / 2), -(DimMLLA_H.Value / 36) / 2, False))
                OutputGeometry = New Projection3d(New LineString3d(Positions), New Vector(1.0, 0.0, 0.0), (DimMLLA_W.Value / 6), True)
                ' Moved the origin to the right point then translate/ rotate to proper location

                OutputGeometry.Transform(MatOnT1)

                SimplePhysical.Outputs("Pole13") = OutputGeometry
            End If

        Catch ex As Exception
            ' Rethrows with the original stack trace. ConstructOutputs stops at the failing piece,
            ' and the exception reaches the caller unchanged.
            Throw
        End Try
    End Sub



    ''' <summary>
    ''' Applies the assembly rules to the datum point and both cable ports. For each output the user
    ''' has not deleted, it creates the output when none exists, or re-places it when the user has
    ''' not taken control. It then allows independent deletion exactly when the user does control
    ''' it. EvaluateWeightCG runs last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        ' The cast to Equipment comes first because CreateCablePort1/2 and EvaluateCablePort1/2
        ' read _equipment. An occurrence of another type throws InvalidCastException, which is
        ' rethrown before any output is touched.
        Try

            ' Rules and assembly logic

            _equipment = DirectCast(Occurrence, Equipment)

            'Datum Point 
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' First evaluation: no output exists yet, so one is created and positioned at
                ' once.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then 'Changes made to geometry outputs should not be overwritten by evaluate
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If

                ' Read after the possible create, so a newly created output takes the flag from
                ' its own state.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'Cable Port 1
            If Not CablePort1.HasBeenDeletedByUser Then
                ' Same create-or-re-place pattern as the datum point.
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()

                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                ' Independent deletion follows user control, as for the datum point.
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            'Cable Port 2
            If Not CablePort2.HasBeenDeletedByUser Then
                ' Same pattern for the second port.
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                ' Same rule as CablePort1.
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Passes the occurrence to this class's own ICustomWeightCG implementation.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates cable port 1 on the equipment with the part's number and sets its constraint's
    ''' reference geometry from CablePort1.Output. It positions the port through EvaluateCablePort1
    ''' before returning it as a BusinessObject for the output slot.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject

        Dim newCablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        newCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim localCablePort As BusinessObject
        localCablePort = newCablePort

        ' Positioning at creation means a new port is placed by the same code that later re-places
        ' it.
        EvaluateCablePort1(localCablePort)
        Return localCablePort
    End Function

    ''' <summary>
    ''' Sets radial placement and places the port at X = +A/2. Z is −P_C/2 − P_D − g − (H/1.8 + (H −
    ''' H/1.8) − (H − H/1.5))/2 − H/72: MatFromPole's Z (−0.0822325) plus Terminal's axis offset
    ''' (−0.02286). That is −0.1050925 with the defaults, level with the terminal axis.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal portObject As BusinessObject)
        Dim cb As CablePort = DirectCast(portObject, CablePort)
        cb.PortConstraint.PortPlacementType = PortPlacementType.Radial

        ' The first, second, third and last terms together reduce to −P_H + H − P_C/2 − H/72, the
        ' same Z as MatFromPole.
        Dim LocPort1 As New Vector(DimMLLA_A.Value / 2, 0, -DimMLLA_P_C.Value / 2 - DimMLLA_P_D.Value - (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) - ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2 - DimMLLA_H.Value / 72)

        Dim RotPort1 As New Vector(0, 0, 0)

        ' The local offset is applied inside the equipment's matrix, so the port follows the
        ' occurrence's position and orientation. The Object result is cast back to Matrix4X4 for
        ' the product.
        Dim MatPort1 As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(LocPort1, RotPort1), Matrix4X4)
        cb.Location = MatPort1.Origin
        ' With zero rotation the local X axis is unchanged, so the normal is the equipment's X
        ' axis, as it is for CablePort2.
        cb.NormalVector = MatPort1.XAxis

    End Sub

    ''' <summary>
    ''' Same as CreateCablePort1 but for port number 2, linked to CablePort2.Output and positioned
    ''' by EvaluateCablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject

        Dim newCablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        newCablePort.PortConstraint.ReferenceGeometry = CablePort2.Output

        Dim localCablePort As BusinessObject
        localCablePort = newCablePort

        EvaluateCablePort2(localCablePort)
        Return localCablePort
    End Function
    ''' <summary>
    ''' Identical to EvaluateCablePort1 except for X = −A/2; the Z expressions match, so both ports
    ''' sit at one height.
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal portObject As BusinessObject)

        Dim cb As CablePort = DirectCast(portObject, CablePort)
        cb.PortConstraint.PortPlacementType = PortPlacementType.Radial

        ' Same Z as CablePort1, −0.1050925 with the defaults, mirrored in X.
        Dim LocPort2 As New Vector((-DimMLLA_A.Value / 2), 0, (-DimMLLA_P_C.Value / 2) - DimMLLA_P_D.Value - (DimMLLA_P_H.Value - DimMLLA_P_D.Value - DimMLLA_H.Value) - ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2 - DimMLLA_H.Value / 72)

        Dim RotPort2 As New Vector(0, 0, 0)

        ' Same composition as port 1: the equipment matrix on the left, the local offset on the
        ' right.
        Dim MatPort2 As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(LocPort2, RotPort2), Matrix4X4)
        cb.Location = MatPort2.Origin
        cb.NormalVector = MatPort2.XAxis

    End Sub
    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the origin with X as its axis direction,
    ''' passing 256 cast to AspectID as its aspect. It then positions the shape through
    ''' EvaluateDatumPoint1.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim DatumPosition As New Position(0, 0, 0)
        ' The final False is passed through as given.
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), AxisDirection.X, DatumPosition, False)
        Dim localDatumPoint1 As BusinessObject
        localDatumPoint1 = shape

        ' set initial location
        EvaluateDatumPoint1(localDatumPoint1)

        Return localDatumPoint1
    End Function

    ''' <summary>
    ''' Re-anchors the datum shape at the origin relative to its parent on each evaluation the user
    ''' does not control.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal shapeObject As BusinessObject)
        Dim datumShape As GenericShape = DirectCast(shapeObject, GenericShape)

        Dim DatumPosition As New Position(0, 0, 0)

        ' The position is relative to the parent, so the datum moves with the equipment.
        SetChildPositonRelativeToParent(datumShape, DatumPosition)
    End Sub

    ''' <summary>
    ''' Wraps Math.Atan: the result is in radians within (−π/2, π/2), ±Infinity maps to ±π/2, and
    ''' NaN stays NaN.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ArcTan = Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG. The body is empty, so the call at the end of EvaluateAssembly
    ''' computes no weight or centre of gravity here.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

    ''' <summary>
    ''' Holds a flat copy of a pipe port definition's values, all read once in the constructor.
    ''' </summary>
    Private Class PipingPort

        Public EndPractice As Long
        Public EndPreparation As Long
        Public EndStandard As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        Public FlangeProjection As Double
        Public FlangeProjectionOrSocketOffset As Double
        Public FlowDirection As Long
        Public ID As String
        Public LinerThicknessAtFaceOfFlange As Double
        Public LinerThicknessAtInsideDiameter As Double
        Public NPD As Double
        Public NPDUnitType As String
        Public PipingInsideDiameter As Double
        Public PipingOutsideDiameter As Double
        Public PipingPointBasis As Long
        Public PortIndex As Long
        Public PressureRating As Long
        Public RaisedFaceOrSocketDiameter As Double
        Public RatingPractice As Long
        Public ReinforcedWallThickness As Double
        Public SchedulePractice As Long
        Public ScheduleThickness As Long
        Public SeatingDepth As Double
        Public SeatingOrGrooveOrSocketDepth As Double
        Public TerminationClass As Long
        Public TerminationSubClass As Long
        Public WallThicknessOrGrooveSetback As Double

        ''' <summary>
        ''' Copies each property of pipePortDef into the field of the same meaning; the only
        ''' branching is on TerminationClass.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are taken from the definition only when
            ' TerminationClass is 5, and set to 0 otherwise. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are copied whatever the class.
            If (pipePortDef.TerminationClass = 5) Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            Me.FlowDirection = pipePortDef.FlowDirection
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is a compound value; only its Size and its Units text are kept.
            Me.NPD = pipePortDef.NPD.Size
            Me.NPDUnitType = pipePortDef.NPD.Units
            Me.PipingInsideDiameter = pipePortDef.PipingInsideDiameter
            Me.PipingOutsideDiameter = pipePortDef.PipingOutsideDiameter
            Me.PipingPointBasis = pipePortDef.PipingPointBasis
            Me.PortIndex = pipePortDef.PortIndex
            Me.PressureRating = pipePortDef.PressureRating
            Me.RaisedFaceOrSocketDiameter = pipePortDef.RaisedFaceOrSocketDiameter
            Me.RatingPractice = pipePortDef.RatingPractice
            Me.ReinforcedWallThickness = pipePortDef.ReinforcedWallThickness
            Me.SchedulePractice = pipePortDef.SchedulePractice
            Me.ScheduleThickness = pipePortDef.ScheduleThickness
            Me.SeatingOrGrooveOrSocketDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Me.TerminationClass = pipePortDef.TerminationClass
            Me.TerminationSubClass = pipePortDef.TerminationSubClass
            Me.WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback
        End Sub

    End Class

End Class
