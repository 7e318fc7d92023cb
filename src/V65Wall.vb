' Builds the parametric 3D symbol of a pole assembly. It has two stacked vertical cylinders and,
' at the pole top, a tiltable arm carrying a cylindrical head and two tapered hinges. Two
' identical clamp sets sit at heights DimClOff1 and DimClOff2, each made of hex nuts, plates, a
' torus bend and two legs. ConstructOutputs turns the catalog dimensions into solids and places
' each one by a local matrix from GetTransformationMatrix combined with a shared frame: oMatrix1
' for the pole top, oMatrixTHat for the tilted head, and oMatrix2 or oMatrix3 for the clamps. Most
' parts are left out when their governing dimension is not positive or when the DimTopHat flag is
' zero. EvaluateAssembly separately creates or refreshes a datum point and a cable port, caching
' the equipment occurrence first because the port code reads it.
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Common.Middle
Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel

'**************************************************************************************
' Class:  V65Wall
' 
' Abstract: A V65Wall symbol is an equipment type assembly class.
'**************************************************************************************

<VariableOutputs()> _
<CacheOption(CacheOptionType.Cached)> _
<SymbolVersion("1.0.0.0")> _
Public Class V65Wall
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Set at the start of EvaluateAssembly from Occurrence. CreateCablePort1 and
    ''' EvaluateCablePort1 read its part number and placement matrix, so it must be assigned before
    ''' either of them runs.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' The first argument of each input attribute is its position in the input list: the catalog
    ''' part is 1 and the dimensions follow as 2 to 22. For InputDouble the last argument is the
    ''' default value.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Only the adjustable pole reads this. It is halved to give that cylinder's radius (default
    ''' 0.0381 gives 0.01905).
    ''' </summary>
    <InputDouble(2, "DimAPDia", "Adjustable Pole Diameter", 0.0381)>
    Public DimAPDia As InputDouble
    <InputDouble(3, "DimArmWid", "Arm Width", 0.088646)>
    Public DimArmWid As InputDouble
    ''' <summary>
    ''' This value drives more than the bottom pole. Half of it is the pole radius that the clamp
    ''' nuts and plates sit against. With DimUBDia it sets the U-bolt centre line at (0.0508 +
    ''' 0.01016) / 2 = 0.03048 by default. It also sets the clamp plate height, DimBPDia + 4 ×
    ''' DimUBDia.
    ''' </summary>
    <InputDouble(4, "DimBPDia", "Bottom Pole Diameter", 0.0508)>
    Public DimBPDia As InputDouble
    ''' <summary>
    ''' This is the height of the bottom cylinder and also the height at which the adjustable pole
    ''' starts. Added to DimAPLen it gives the pole-top height used by oMatrix1.
    ''' </summary>
    <InputDouble(5, "DimBPLen", "Bottom Pole Length", 1.64592)>
    Public DimBPLen As InputDouble
    <InputDouble(6, "DimClampH", "Clamp Height", 0.0508)>
    Public DimClampH As InputDouble
    ''' <summary>
    ''' The length plates sweep DimClampL / 2 and are offset by ±DimClampL / 4 along the clamp
    ''' frame's Z. The width plates use DimClampL / 4 to line up with the top edge of those plates.
    ''' </summary>
    <InputDouble(7, "DimClampL", "Clamp Length", 0.1778)>
    Public DimClampL As InputDouble
    ''' <summary>
    ''' This is the hex nut length and the plate thickness, and it adds 6 × DimClampThk to each
    ''' U-bolt leg. Nuts are skipped when it is zero or less, but plates are still built with a
    ''' zero-thickness profile.
    ''' </summary>
    <InputDouble(8, "DimClampThk", "Clamp Thickness", 0.00508)>
    Public DimClampThk As InputDouble
    ''' <summary>
    ''' This is the sweep length of the width plates and sets the outer face of the second and
    ''' fourth length plates at −(DimBPDia / 2 + DimClampW).
    ''' </summary>
    <InputDouble(9, "DimClampW", "Clamp Width", 0.1016)>
    Public DimClampW As InputDouble
    ''' <summary>
    ''' The angle is used directly as radians, negated, as a rotation about Y in oMatrixTHat, so the
    ''' arm, head and hinges tilt together about the top of the lower arm block.
    ''' </summary>
    <InputDouble(10, "DimTHatAngle", "Top Hat Angle", 0)>
    Public DimTHatAngle As InputDouble
    ''' <summary>
    ''' Called D in the comments below. It sets the lower arm block height to 4D / 3, the Z of the
    ''' hat frame origin, the arm depth, the head cylinder length, and the hinge profiles (D / 2
    ''' high near the arm).
    ''' </summary>
    <InputDouble(11, "DimTHatDep", "Top Hat Depth", 0.045212)>
    Public DimTHatDep As InputDouble
    ''' <summary>
    ''' This value only enters the hinge profiles. It places each hinge's far rectangle so that the
    ''' hinge ends DimTHatWid / 2 from the head's centre line.
    ''' </summary>
    <InputDouble(12, "DimTHatWid", "Top Hat Width", 0.295148)>
    Public DimTHatWid As InputDouble
    ''' <summary>
    ''' Half of it is the head cylinder radius. The hinges start at 0.99 of that radius off the
    ''' head's centre line.
    ''' </summary>
    <InputDouble(13, "DimHeadDia", "Head Diameter", 0.258572)>
    Public DimHeadDia As InputDouble
    ''' <summary>
    ''' The arm is swept DimHToPole + 0.030607. Because the arm starts at X = −0.030607 in the hat
    ''' frame, its end lies DimHToPole along X from the pole axis when the tilt is zero.
    ''' </summary>
    <InputDouble(14, "DimHToPole", "Head to Pole Center", 0.24765)>
    Public DimHToPole As InputDouble
    <InputDouble(15, "DimLFLen", "Light Fixture Length", 0.407162)>
    Public DimLFLen As InputDouble
    ''' <summary>
    ''' This is a Double used as an on/off flag. Any nonzero value builds the lower arm block, arm,
    ''' head and both hinges, and zero leaves all five out.
    ''' </summary>
    <InputDouble(16, "DimTopHat", "Top Hat", 1)>
    Public DimTopHat As InputDouble
    <InputDouble(17, "DimTubeDia", "Handrail Tube Diameter", 0.0381)>
    Public DimTubeDia As InputDouble
    ''' <summary>
    ''' Half of it is the U-bolt rod radius. The whole value is the hex nut circumradius and enters
    ''' the plate height as 4 × DimUBDia.
    ''' </summary>
    <InputDouble(18, "DimUBDia", "U-Bolt Diameter", 0.01016)>
    Public DimUBDia As InputDouble
    ''' <summary>
    ''' The adjustable cylinder is built only when this is positive. It also adds to the pole-top
    ''' height in oMatrix1 even when zero.
    ''' </summary>
    <InputDouble(19, "DimAPLen", "Adjustable Pole Length", 1.09728)>
    Public DimAPLen As InputDouble
    ''' <summary>
    ''' This is the Z of oMatrix2, the frame of the first clamp set (default 0.508). It is measured
    ''' from the pole base, not from the top.
    ''' </summary>
    <InputDouble(20, "DimClOff1", "Clamp Offset 1", 0.508)>
    Public DimClOff1 As InputDouble
    ''' <summary>
    ''' This is the Z of oMatrix3, the frame of the second clamp set (default 1.27). That set
    ''' repeats the first set's local placements.
    ''' </summary>
    <InputDouble(21, "DimClOff2", "Clamp Offset 2", 1.27)>
    Public DimClOff2 As InputDouble
    ''' <summary>
    ''' Used directly as radians about Z in oMatrix1. Every part placed through oMatrix1 (lower arm,
    ''' arm, head, hinges) turns with it, while the poles and clamps do not.
    ''' </summary>
    <InputDouble(22, "DimPoleRot", "Pole Rotation Angle", 0)>
    Public DimPoleRot As InputDouble

    ''' <summary>
    ''' Filled and kept up to date by EvaluateAssembly through CreateDatumPoint1 and
    ''' EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.System)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Filled and kept up to date by EvaluateAssembly through CreateCablePort1 and
    ''' EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.User)>
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs stores every solid in this aspect's Outputs under a fixed name such as
    ''' "ArmLower" or "HexNut3". Parts that are skipped simply get no entry.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition


    ''' <summary>
    ''' Builds a 4×4 placement from Euler angles in radians and a translation. The angles are turned
    ''' into a quaternion and then into a rotation matrix, with the translation in entries 12 to 14.
    ''' With translation stored there, entries 0–2, 4–6 and 8–10 hold the images of the local X, Y
    ''' and Z axes. The function declares no return type, so callers receive Object and some cast it
    ''' back to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        'Returns a transformation Matrix
        ' Calculate a quaternion.
        Dim q0, q1, q2, q3 As Double
        Dim s1, c1, s2, c2, s3, c3 As Double
        ' Y gives the first factor pair (s1, c1), Z the second (s2, c2) and X the third (s3, c3).
        ' Rotations do not commute, so reordering these pairs changes every placement built here.
        s1 = Math.Sin(eulerAngles.Y / 2)
        c1 = Math.Cos(eulerAngles.Y / 2)
        s2 = Math.Sin(eulerAngles.Z / 2)
        c2 = Math.Cos(eulerAngles.Z / 2)
        s3 = Math.Sin(eulerAngles.X / 2)
        c3 = Math.Cos(eulerAngles.X / 2)
        Dim c1c2, s1s2 As Double
        c1c2 = (c1 * c2)
        s1s2 = (s1 * s2)
        ' q0, q1 and q2 are the vector part of the quaternion and q3 is its scalar part. Example
        ' for (0, −π/2, 0): s1 = −0.7071 and c1 = 0.7071, with s2 = s3 = 0 and c2 = c3 = 1. That
        ' gives q0 = 0, q1 = −0.7071, q2 = 0 and q3 = 0.7071.
        q0 = (s3 * c1c2 - c3 * s1s2)
        q1 = (c3 * s1 * c2 + s3 * c1 * s2)
        q2 = (c3 * c1 * s2 - s3 * s1 * c2)
        q3 = (c3 * c1c2 + s3 * s1s2)
        ' Calculate an equivalent rotation matrix.
        Dim xform As New Matrix4X4
        ' Continuing that example, entries 0–2 become (0, 0, 1), entries 4–6 become (0, 1, 0) and
        ' entries 8–10 become (−1, 0, 0). A −90° turn about Y therefore carries local X onto +Z,
        ' and the poles rely on this.
        xform.SetIndexValue(0, (q3 * q3 + q0 * q0 - q1 * q1 - q2 * q2))
        xform.SetIndexValue(1, (2 * q0 * q1 + 2 * q3 * q2))
        xform.SetIndexValue(2, (2 * q0 * q2 - 2 * q3 * q1))
        ' Entries 3, 7 and 11 stay zero and entry 15 is one, so the matrix is a rigid placement
        ' with no projective part.
        xform.SetIndexValue(3, 0)
        xform.SetIndexValue(4, (2 * q0 * q1 - 2 * q3 * q2))
        xform.SetIndexValue(5, (q3 * q3 - q0 * q0 + q1 * q1 - q2 * q2))
        xform.SetIndexValue(6, (2 * q1 * q2 + 2 * q3 * q0))
        xform.SetIndexValue(7, 0)
        xform.SetIndexValue(8, (2 * q0 * q2 + 2 * q3 * q1))
        xform.SetIndexValue(9, (2 * q1 * q2 - 2 * q3 * q0))
        xform.SetIndexValue(10, (q3 * q3 - q0 * q0 - q1 * q1 + q2 * q2))
        xform.SetIndexValue(11, 0)
        ' The rotation acts about the local origin before the shift, so every translation passed
        ' in is measured in the parent frame, not along the rotated axes.
        xform.SetIndexValue(12, translation.X)
        xform.SetIndexValue(13, translation.Y)
        xform.SetIndexValue(14, translation.Z)
        xform.SetIndexValue(15, 1)
        Return xform
    End Function

    '+*************************************************************************************************
    ' Method:ConstructOutputs 
    '
    ' Description:
    '   Generates Physical Outputs for the defined aspects
    '**************************************************************************************************
    Protected Overrides Sub ConstructOutputs()
        Try
            ' One helper serves every cylinder and torus. Before each creation its active matrix
            ' is reset, so each part is placed only by its own Transform call.
            Dim oSymbolGeometryHelper As New SymbolGeometryHelper
            Dim oTranslation As Vector
            Dim oOrientation As Vector
            Dim oLinestringColl As Collection(Of Position)
            Dim oPoints As Collection(Of Position)
            ' oMatrix is scratch space reused for each part's final placement. oMatrix1 (pole
            ' top), oMatrixTHat (tilted head), oMatrix2 and oMatrix3 (clamps) are shared frames.
            ' Each must be computed before the first part that multiplies by it.
            Dim oMatrix As New Matrix4X4
            Dim oMatrix1 As New Matrix4X4
            Dim oMatrixTHat As New Matrix4X4
            Dim oMatrix2 As New Matrix4X4
            Dim oMatrix3 As New Matrix4X4


            ' The adjustable pole stands on top of the bottom pole, starting at Z = DimBPLen. It
            ' is omitted when its length is zero or negative.
            If DimAPLen.Value > 0 Then
                'Adjustable Pole Dia
                oTranslation = New Vector(0, 0, DimBPLen.Value)
                ' A −90° turn about Y maps local X onto +Z (worked in GetTransformationMatrix).
                ' Both poles use the same turn so they share one vertical axis.
                oOrientation = New Vector(0, -90 * Math.PI / 180, 0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                ' Resetting the active matrix here keeps any placement from the helper's previous
                ' state out of this cylinder. Only the Transform below positions it.
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim outputAdjustablePole As Geometry3d
                outputAdjustablePole = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimAPDia.Value / 2,
                                                               DimAPLen.Value)
                outputAdjustablePole.Transform(oMatrix)
                Me.SimplePhysical.Outputs("AdjustablePole") = outputAdjustablePole
            End If

            ' The bottom pole starts at the origin and is omitted when DimBPLen is zero or
            ' negative. The clamp frames are still built from the origin regardless.
            If DimBPLen.Value > 0 Then
                oTranslation = New Vector(0, 0, 0)
                oOrientation = New Vector(0, -90 * Math.PI / 180, 0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim outputBottomPole As Geometry3d
                outputBottomPole = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBPDia.Value / 2,
                                                               DimBPLen.Value)
                outputBottomPole.Transform(oMatrix)
                Me.SimplePhysical.Outputs("BottomPole") = outputBottomPole
            End If


            ' This is the pole-top frame. With the defaults, 1.64592 + 1.09728 puts it at Z =
            ' 2.7432, turned about Z by DimPoleRot.
            oTranslation = New Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            oOrientation = New Vector(0, 0, DimPoleRot.Value)
            oMatrix1 = GetTransformationMatrix(oTranslation, oOrientation)

            'Arm
            If DimTopHat.Value Then
                ' The offset and sweep keep the block centred on the pole. The sweep of 0.061214
                ' is twice 0.030607, so the block spans X from −0.030607 to +0.030607. The Z shift
                ' equals the profile's half-height 2D / 3, so the block runs from the pole top up
                ' to 4D / 3. With the default D = 0.045212 that is 0.060283.
                oTranslation = New Vector(-0.030607,
                                          0,
                                          ((DimTHatDep.Value / 3) + Me.DimTHatDep.Value) / 2)
                oOrientation = New Vector(0, 0, 0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                ' This combines the block's local placement with the pole-top frame, so the block
                ' follows both the pole height and DimPoleRot.
                oMatrix = oMatrix1*oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)


                Dim outputArmLower As Geometry3d
                oLinestringColl = New Collection(Of Position)
                ' The closed rectangle in the local YZ plane (X = 0) is DimArmWid wide and 4D / 3
                ' high, with the fifth point repeating the first.
                oLinestringColl.Add(New Position(0,
                                                 -DimArmWid.Value / 2,
                                                 -((DimTHatDep.Value / 3) + Me.DimTHatDep.Value) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimArmWid.Value / 2,
                                                 -((DimTHatDep.Value / 3) + Me.DimTHatDep.Value) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimArmWid.Value / 2,
                                                 ((DimTHatDep.Value / 3) + Me.DimTHatDep.Value) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -DimArmWid.Value / 2,
                                                 ((DimTHatDep.Value / 3) + Me.DimTHatDep.Value) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -DimArmWid.Value / 2,
                                                 -((DimTHatDep.Value / 3) + Me.DimTHatDep.Value) / 2, False))
                ' The profile is swept along local +X. The sweep length matches the 0.030607
                ' offset above, which keeps the block centred.
                outputArmLower = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), 0.061214, True)
                outputArmLower.Transform(oMatrix)
                Me.SimplePhysical.Outputs("ArmLower") = outputArmLower
            End If


    'Arm
    oTranslation = New Vector(-0.030607,
                              0,
                              (Me.DimTHatDep.Value) + (Me.DimTHatDep.Value / 3))
    ' The hat frame sits at the top of the lower block (Z = 4D / 3) and at its back face (X =
    ' −0.030607), tilted about Y by −DimTHatAngle. Arm, head and both hinges are placed through
    ' it, so they tilt as one unit.
    oOrientation = New Vector(0, -Me.DimTHatAngle.Value, 0)

    oMatrixTHat = GetTransformationMatrix(oTranslation, oOrientation)

    Dim outputArm As Geometry3d
            ' There are two requirements: the sweep length must be positive and the flag nonzero.
            ' VB evaluates Not after the comparison, so the test is "DimTopHat is not 0". And
            ' evaluates both sides without short-circuiting.
            If Me.DimHToPole.Value + 0.030607 > 0 And Not Me.DimTopHat.Value = False Then
                'Arm
                oTranslation = New Vector(0,
                                          0,
                                          -DimTHatDep.Value / 2)
                oOrientation = New Vector(0, 0, 0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                ' The multiplication order takes the arm's own placement into the hat frame and
                ' then into the pole-top frame. The head and hinges use the same order.
                oMatrix = oMatrixTHat *oMatrix
                oMatrix = oMatrix1 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)


                ' The arm cross-section is a closed DimArmWid × D rectangle in the local YZ plane.
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 -DimArmWid.Value / 2,
                                                 -DimTHatDep.Value / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimArmWid.Value / 2,
                                                 -DimTHatDep.Value / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimArmWid.Value / 2,
                                                 DimTHatDep.Value / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -DimArmWid.Value / 2,
                                                 DimTHatDep.Value / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -DimArmWid.Value / 2,
                                                 -DimTHatDep.Value / 2, False))
                ' The sweep length is DimHToPole + 0.030607, which is 0.278257 with the defaults.
                ' This makes the arm end at DimHToPole from the pole axis, matching where the head
                ' is placed.
                outputArm = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimHToPole.Value + 0.030607, True)
                outputArm.Transform(oMatrix)
                Me.SimplePhysical.Outputs("Arm") = outputArm
            End If


            ' The head is built only when its length D is positive and the flag is nonzero.
            If Me.DimTHatDep.Value > 0 And Not Me.DimTopHat.Value = False Then
                'Hat
                oTranslation = New Vector(Me.DimHToPole.Value + 0.030607,
                                          0,
                                          0)
                ' A +90° turn about Y maps local X to (0, 0, −1), the opposite sense to the −90°
                ' used for the poles.
                oOrientation = New Vector(0,
                                          90 * Math.PI / 180,
                                          0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrixTHat *oMatrix
                oMatrix = oMatrix1 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputHat As Geometry3d
                ' This cylinder has radius DimHeadDia / 2 (0.129286 by default) and length D.
                outputHat = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2,
                                                                 DimTHatDep.Value)
                outputHat.Transform(oMatrix)
                Me.SimplePhysical.Outputs("Hat") = outputHat
            End If
            ' The first hinge is built whenever the flag is nonzero, whatever the sizes are.
            If Not Me.DimTopHat.Value = False Then
                'Hinge1
                oTranslation = New Vector(Me.DimHToPole.Value + 0.030607,
                                          Me.DimHeadDia.Value / 2 * 0.99,
                                          (Me.DimTHatDep.Value / 4) - Me.DimTHatDep.Value)
                ' A +90° turn about Z carries local X to +Y. The second hinge uses −90° and a
                ' negative Y offset, which makes it the mirror image.
                oOrientation = New Vector(0,
                                          0,
                                          90 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrixTHat *oMatrix
                oMatrix = oMatrix1 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputHingeUpper1 As Geometry3d
                oPoints = New Collection(Of Position)
                ' This is the far rectangle of the hinge: 0.0254 wide along X and only 0.00635
                ' high, from −D / 4 to −D / 4 + 0.00635. It is offset by (DimTHatWid − DimHeadDia)
                ' / 2 + 0.01 × DimHeadDia / 2, which is 0.018288 + 0.001293 = 0.019581 by default.
                oPoints.Add(New Position(0.0127,
                                         -(Me.DimTHatDep.Value / 2) / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                oPoints.Add(New Position(-0.0127,
                                         -(Me.DimTHatDep.Value / 2) / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                oPoints.Add(New Position(-0.0127,
                                         0.00635 - Me.DimTHatDep.Value / 2 / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                oPoints.Add(New Position(0.0127,
                                         0.00635 - Me.DimTHatDep.Value / 2 / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                oPoints.Add(New Position(0.0127,
                                         -(Me.DimTHatDep.Value / 2) / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                ' This is the near rectangle at local Z = 0, with the same 0.0254 width but the
                ' full D / 2 height (±0.011303 by default). Joining it to the smaller far
                ' rectangle gives a tapered hinge.
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0.0127,
                                                 -(DimTHatDep.Value / 2) / 2,
                                                 0))
                oLinestringColl.Add(New Position(-0.0127,
                                                 -(DimTHatDep.Value / 2) / 2,
                                                 0))
                oLinestringColl.Add(New Position(-0.0127,
                                                 DimTHatDep.Value / 2 / 2,
                                                 0))
                oLinestringColl.Add(New Position(0.0127,
                                                 DimTHatDep.Value / 2 / 2,
                                                 0))
                oLinestringColl.Add(New Position(0.0127,
                                                 -(Me.DimTHatDep.Value / 2) / 2,
                                                 0))
                ' Ruled3d joins the two closed five-point strings. Both list their corners in the
                ' same order, so the side faces connect matching corners.
                outputHingeUpper1 = New Ingr.SP3D.Common.Middle.Ruled3d(New LineString3d(oPoints),
                                                           New LineString3d(oLinestringColl), True)

                ' The extra matrix sends local X to Y, Y to Z and Z to X, which turns the taper
                ' direction (local Z) onto the hinge frame's X. The start offset of 0.99R plus the
                ' taper's (W − 2R) / 2 + 0.01R adds to W / 2. With the defaults, 0.127993 +
                ' 0.019581 = 0.147574.
                outputHingeUpper1.Transform(oMatrix * New Matrix4X4(New Double() {0, 1, 0, 0,
                                                                                   0, 0, 1, 0,
                                                                                   1, 0, 0, 0,
                                                                                   0, 0, 0, 1}, True))
                Me.SimplePhysical.Outputs("HingeUpper1") = outputHingeUpper1
            End If

            ' The second hinge mirrors the first: it has a negative Y offset and a −90° turn about
            ' Z, with identical profiles.
            If Not Me.DimTopHat.Value = False Then
                'Hinge2
                oTranslation = New Vector(Me.DimHToPole.Value + 0.030607,
                                          -(Me.DimHeadDia.Value / 2) * 0.99,
                                          (Me.DimTHatDep.Value / 4) - Me.DimTHatDep.Value)
                oOrientation = New Vector(0,
                                          0,
                                          -90 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrixTHat *oMatrix
                oMatrix = oMatrix1 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputHingeUpper2 As Geometry3d

                oPoints = New Collection(Of Position)
                oPoints.Add(New Position(0.0127,
                                         -(Me.DimTHatDep.Value / 2) / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                oPoints.Add(New Position(-0.0127,
                                         -(Me.DimTHatDep.Value / 2) / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                oPoints.Add(New Position(-0.0127,
                                         0.00635 - Me.DimTHatDep.Value / 2 / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                oPoints.Add(New Position(0.0127,
                                         0.00635 - Me.DimTHatDep.Value / 2 / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                oPoints.Add(New Position(0.0127,
                                         -(Me.DimTHatDep.Value / 2) / 2 + 0,
                                         (Me.DimTHatWid.Value - Me.DimHeadDia.Value) / 2 +
                                         Me.DimHeadDia.Value / 2 * 0.01))
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0.0127,
                                                 -(DimTHatDep.Value / 2) / 2,
                                                 0))
                oLinestringColl.Add(New Position(-0.0127,
                                                 -(DimTHatDep.Value / 2) / 2,
                                                 0))
                oLinestringColl.Add(New Position(-0.0127,
                                                 DimTHatDep.Value / 2 / 2,
                                                 0))
                oLinestringColl.Add(New Position(0.0127,
                                                 DimTHatDep.Value / 2 / 2,
                                                 0))
                oLinestringColl.Add(New Position(0.0127,
                                                 -(Me.DimTHatDep.Value / 2) / 2,
                                                 0))
                outputHingeUpper2 = New Ingr.SP3D.Common.Middle.Ruled3d(New LineString3d(oPoints),
                                                           New LineString3d(oLinestringColl), True)
                outputHingeUpper2.Transform(oMatrix * New Matrix4X4(New Double() {0, 1, 0, 0,
                                                                                   0, 0, 1, 0,
                                                                                   1, 0, 0, 0,
                                                                                   0, 0, 0, 1}, True))
                Me.SimplePhysical.Outputs("HingeUpper2") = outputHingeUpper2
            End If

            ' This clamp frame is a pure lift along Z by DimClOff1 with no rotation. All first-set
            ' clamp parts are placed through it.
            oTranslation = New Vector(0,
                                      0,
                                      DimClOff1.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix2 = GetTransformationMatrix(oTranslation, oOrientation)


            ' The nuts are built only for a positive clamp thickness, because that thickness is
            ' their length.
            If Me.DimClampThk.Value > 0 Then
                'HexNut1
                oTranslation = New Vector(-(Me.DimBPDia.Value / 2) - Me.DimClampThk.Value,
                                          (Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                          0)
                ' A 180° turn about Z reverses local X. The sweep along local +X therefore runs
                ' away from the pole, from −0.03048 to −0.03556 with the defaults.
                oOrientation = New Vector(0, 0, 180 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix2 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                ' The seven points trace a closed hexagon in the YZ plane, with corners DimUBDia
                ' from the centre and 60° apart. The width across flats is 2 × sin 60° × DimUBDia,
                ' which is 0.017598 by default.
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 -Me.DimUBDia.Value))
                oLinestringColl.Add(New Position(0,
                                                 -Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 -Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 -Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 Me.DimUBDia.Value))
                oLinestringColl.Add(New Position(0,
                                                 Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 -Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 -Me.DimUBDia.Value))
                Dim outputHexNut1 As Geometry3d
                ' The hexagon is swept by DimClampThk, so the nut is as long as the plate is
                ' thick.
                outputHexNut1 = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimClampThk.Value, True)
                outputHexNut1.Transform(oMatrix)
                Me.SimplePhysical.Outputs("HexNut1") = outputHexNut1
            End If


            ' The second nut matches the first but sits at −Y, on the line of UboltLeg2 and the
            ' torus offset.
            If Me.DimClampThk.Value > 0 Then
                'HexNut2
                oTranslation = New Vector(-(Me.DimBPDia.Value / 2) - Me.DimClampThk.Value,
                                          -(Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                          0)
                oOrientation = New Vector(0, 0, 180 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix2 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 -Me.DimUBDia.Value))
                oLinestringColl.Add(New Position(0,
                                                 -Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 -Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 -Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 Me.DimUBDia.Value))
                oLinestringColl.Add(New Position(0,
                                                 Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 -Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 -Me.DimUBDia.Value))
                Dim outputHexNut2 As Geometry3d
                outputHexNut2 = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimClampThk.Value, True)
                outputHexNut2.Transform(oMatrix)
                Me.SimplePhysical.Outputs("HexNut2") = outputHexNut2
            End If


            ' Testing DimClampL / 2 > 0 has the same effect as testing DimClampL > 0.
            If Me.DimClampL.Value / 2 > 0 Then
                'MountPlateLength1
                oTranslation = New Vector(-(Me.DimBPDia.Value + Me.DimClampThk.Value) / 2,
                                          0,
                                          -(Me.DimClampL.Value / 4))
                ' With X = π/2 and Y = −π/2 the matrix maps local X to +Z, Y to −X and Z to −Y.
                ' The sweep therefore rises along the pole, from −DimClampL / 4 to +DimClampL / 4,
                ' centred on the clamp height.
                oOrientation = New Vector(90 * Math.PI / 180,
                                          -90 * Math.PI / 180,
                                          0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix2 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputMountPlateLength1 As Geometry3d
                oLinestringColl = New Collection(Of Position)
                ' The profile is DimClampThk thick and DimBPDia + 4 × DimUBDia tall, which is
                ' 0.00508 × 0.09144 by default. After the turn its height lies across Y and covers
                ' both U-bolt legs.
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                outputMountPlateLength1 =  New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimClampL.Value / 2, True)
                outputMountPlateLength1.Transform(oMatrix)
                Me.SimplePhysical.Outputs("MountPlateLength1") = outputMountPlateLength1
            End If

            ' This plate sits on the far side of the clamp. Its centre at −DimBPDia / 2 −
            ' DimClampW + DimClampThk / 2 puts the outer face at −(DimBPDia / 2 + DimClampW),
            ' which is −0.127 by default. Its Z offset is +DimClampL / 4, not the −DimClampL / 4
            ' of the first plate.
            If Me.DimClampL.Value / 2 > 0 Then
                'MountPlateLength2
                oTranslation = New Vector((-Me.DimBPDia.Value / 2) - Me.DimClampW.Value + Me.DimClampThk.Value / 2,
                                          0,
                                          Me.DimClampL.Value / 4)
                oOrientation = New Vector(90 * Math.PI / 180,
                                          -90 * Math.PI / 180,
                                          0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix2 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputMountPlateLength2 As Geometry3d
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                outputMountPlateLength2 = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimClampL.Value / 2, True)
                outputMountPlateLength2.Transform(oMatrix)
                Me.SimplePhysical.Outputs("MountPlateLength2") = outputMountPlateLength2
            End If


            ' With X = π/2 and Y = π the matrix maps local X to −X, Y to −Z and Z to −Y. The sweep
            ' of DimClampW therefore runs outward from the pole surface, from −0.0254 to −0.127 by
            ' default. The thickness spans Z from DimClampL / 4 − DimClampThk to DimClampL / 4,
            ' which is 0.03937 to 0.04445.
            If Me.DimClampW.Value > 0 Then
                'MountPlateWidth1
                oTranslation = New Vector(-Me.DimBPDia.Value / 2,
                                          0,
                                          Me.DimClampL.Value / 4 - Me.DimClampThk.Value / 2)
                oOrientation = New Vector(90 * Math.PI / 180,
                                          180 * Math.PI / 180,
                                          0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix2 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputMountPlateWidth1 As Geometry3d
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                ' Sweeping by DimClampW makes this plate reach exactly the outer face of the
                ' second length plate.
                outputMountPlateWidth1 = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimClampW.Value, True)
                outputMountPlateWidth1.Transform(oMatrix)
                Me.SimplePhysical.Outputs("MountPlateWidth1") = outputMountPlateWidth1
            End If


            'Clamp Circular Torus
            Dim bMirrorCircularTorus1 As Boolean
            bMirrorCircularTorus1 = True
            'Check for the Half-circle torus
            oTranslation = New Vector(0,
                                      -(Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                      0)
            oOrientation = New Vector(0,
                                      0,
                                      0)
            oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
            oMatrix = oMatrix2 *oMatrix

            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            Dim outputTorus1 As Geometry3d
            ' The major radius (DimBPDia + DimUBDia) / 2 is the leg centre-line distance (0.03048
            ' by default), and the minor radius is the rod radius (0.00508). The IIf compares
            ' constants only and holds, so the first literal is always the sweep argument. Unlike
            ' the other clamp parts, the torus is built with no size check.
            outputTorus1 = oSymbolGeometryHelper.CreateCircularTorus(OccurrenceConnection,
                                                      (Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                                      Me.DimUBDia.Value / 2,
                                                      CDbl(IIf(Math.Round(180.0, 1) = 180, 3.1433379828417873, Math.PI)))
            outputTorus1.Transform(oMatrix)
            Me.SimplePhysical.Outputs("Torus1") = outputTorus1
            ' The legs are built only when their length DimBPDia / 2 + 6 × DimClampThk is
            ' positive. That is 0.0254 + 0.03048 = 0.05588 with the defaults.
            If Me.DimBPDia.Value / 2 + (6 * Me.DimClampThk.Value) > 0 Then
                'UBolt Leg 1
                oTranslation = New Vector(0,
                                          (Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                          0)
                oOrientation = New Vector(0,
                                          0,
                                          180 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix2 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputUboltLeg1 As Geometry3d
                outputUboltLeg1 = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, Me.DimUBDia.Value / 2,
                                                                       (Me.DimBPDia.Value / 2 +
                                                                        6 * Me.DimClampThk.Value))
                outputUboltLeg1.Transform(oMatrix)
                Me.SimplePhysical.Outputs("UboltLeg1") = outputUboltLeg1
            End If

            ' The second leg mirrors the first at −Y, lining up with HexNut2 and the torus offset.
            If Me.DimBPDia.Value / 2 + (6 * Me.DimClampThk.Value) > 0 Then
                'U-Bolt leg2
                oTranslation = New Vector(0,
                                          -(Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                          0)
                oOrientation = New Vector(0,
                                          0,
                                          180 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix2 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputUboltLeg2 As Geometry3d
                outputUboltLeg2 = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, Me.DimUBDia.Value / 2,
                                                                       (Me.DimBPDia.Value / 2 +
                                                                        6 * Me.DimClampThk.Value))
                outputUboltLeg2.Transform(oMatrix)
                Me.SimplePhysical.Outputs("UboltLeg2") = outputUboltLeg2
            End If

            ' The second clamp frame is a pure lift along Z by DimClOff2. The following parts
            ' repeat the first set's local placements exactly, with oMatrix3 in place of oMatrix2
            ' and outputs numbered 3, 4 and Torus2.
            oTranslation = New Vector(0,
                                      0,
                                      DimClOff2.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix3 = GetTransformationMatrix(oTranslation, oOrientation)

            ' This matches HexNut1 (+Y leg line, 180° turn, swept by DimClampThk), placed in the
            ' second clamp frame.
            If Me.DimClampThk.Value > 0 Then
                'HexNut3
                oTranslation = New Vector(-(Me.DimBPDia.Value / 2) - Me.DimClampThk.Value,
                                          (Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                          0)
                oOrientation = New Vector(0, 0, 180 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix3 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputHexNut3 As Geometry3d
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 -Me.DimUBDia.Value))
                oLinestringColl.Add(New Position(0,
                                                 -Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 -Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 -Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 Me.DimUBDia.Value))
                oLinestringColl.Add(New Position(0,
                                                 Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 -Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 -Me.DimUBDia.Value))
                outputHexNut3 = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl), New Vector(1, 0, 0), Me.DimClampThk.Value, True)
                outputHexNut3.Transform(oMatrix)
                Me.SimplePhysical.Outputs("HexNut3") = outputHexNut3
            End If


            ' This matches HexNut2 at −Y, in the second clamp frame.
            If Me.DimClampThk.Value > 0 Then
                'HexNut4
                oTranslation = New Vector(-(Me.DimBPDia.Value / 2) - Me.DimClampThk.Value,
                                          -(Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                          0)
                oOrientation = New Vector(0, 0, 180 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix3 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputHexNut4 As Geometry3d
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 -Me.DimUBDia.Value))
                oLinestringColl.Add(New Position(0,
                                                 -Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 -Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 -Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 Me.DimUBDia.Value))
                oLinestringColl.Add(New Position(0,
                                                 Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 Math.Sin(60 * Math.PI / 180) * Me.DimUBDia.Value,
                                                 -Me.DimUBDia.Value / 2))
                oLinestringColl.Add(New Position(0,
                                                 0,
                                                 -Me.DimUBDia.Value))
                outputHexNut4 = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimClampThk.Value, True)
                outputHexNut4.Transform(oMatrix)
                Me.SimplePhysical.Outputs("HexNut4") = outputHexNut4
            End If


            ' This matches MountPlateLength1: inner face on the pole surface, swept ±DimClampL / 4
            ' about the clamp height.
            If Me.DimClampL.Value / 2 > 0 Then
                'MountPlateLength3
                oTranslation = New Vector(-(Me.DimBPDia.Value + Me.DimClampThk.Value) / 2,
                                          0,
                                          -(Me.DimClampL.Value / 4))
                oOrientation = New Vector(90 * Math.PI / 180,
                                          -90 * Math.PI / 180,
                                          0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix3 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputMountPlateLength3 As Geometry3d
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                outputMountPlateLength3 = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimClampL.Value / 2, True)
                outputMountPlateLength3.Transform(oMatrix)
                Me.SimplePhysical.Outputs("MountPlateLength3") = outputMountPlateLength3
            End If

            ' This matches MountPlateLength2: outer face at −(DimBPDia / 2 + DimClampW), Z offset
            ' +DimClampL / 4.
            If Me.DimClampL.Value / 2 > 0 Then
                'MountPlateLength4
                oTranslation = New Vector(-Me.DimBPDia.Value / 2 - Me.DimClampW.Value + Me.DimClampThk.Value / 2,
                                          0,
                                          Me.DimClampL.Value / 4)
                oOrientation = New Vector(90 * Math.PI / 180,
                                          -90 * Math.PI / 180,
                                          0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix3 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputMountPlateLength4 As Geometry3d
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                outputMountPlateLength4 = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimClampL.Value / 2, True)
                outputMountPlateLength4.Transform(oMatrix)
                Me.SimplePhysical.Outputs("MountPlateLength4") = outputMountPlateLength4
            End If


            ' This matches MountPlateWidth1: swept outward by DimClampW, with its upper face at Z
            ' = DimClampL / 4 in the clamp frame.
            If Me.DimClampW.Value > 0 Then
                'MountPlateWidth2
                oTranslation = New Vector(-Me.DimBPDia.Value / 2,
                                          0,
                                          Me.DimClampL.Value / 4 - Me.DimClampThk.Value / 2)
                oOrientation = New Vector(90 * Math.PI / 180,
                                          180 * Math.PI / 180,
                                          0)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix3 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputMountPlateWidth2 As Geometry3d
                oLinestringColl = New Collection(Of Position)
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                oLinestringColl.Add(New Position(0,
                                                 Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 (Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2, False))
                oLinestringColl.Add(New Position(0,
                                                 -Me.DimClampThk.Value / 2,
                                                 -((Me.DimBPDia.Value + Me.DimUBDia.Value * 4) / 2), False))
                outputMountPlateWidth2 =  New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(oLinestringColl),
                                                            New Vector(1, 0, 0), Me.DimClampW.Value, True)
                outputMountPlateWidth2.Transform(oMatrix)
                Me.SimplePhysical.Outputs("MountPlateWidth2") = outputMountPlateWidth2
            End If


            'Clamp Circular Torus
            Dim bMirrorCircularTorus2 As Boolean
            bMirrorCircularTorus2 = True
            'Check for the Half-circle torus
            oTranslation = New Vector(0,
                                      -(Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                      0)
            oOrientation = New Vector(0,
                                      0,
                                      0)
            oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
            oMatrix = oMatrix3 *oMatrix

            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            Dim outputTorus2 As Geometry3d
            outputTorus2 = oSymbolGeometryHelper.CreateCircularTorus(OccurrenceConnection,
                                                      (Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                                      Me.DimUBDia.Value / 2,
                                                      CDbl(IIf(Math.Round(180.0, 1) = 180, 3.1433379828417873, Math.PI)))
            outputTorus2.Transform(oMatrix)
            Me.SimplePhysical.Outputs("Torus2") = outputTorus2


            ' This matches UboltLeg1 on the +Y leg line, with length DimBPDia / 2 + 6 ×
            ' DimClampThk, in the second clamp frame.
            If Me.DimBPDia.Value / 2 + (6 * Me.DimClampThk.Value) > 0 Then
                'UBolt Leg 3
                oTranslation = New Vector(0,
                                          (Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                          0)
                oOrientation = New Vector(0,
                                          0,
                                          180 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix3 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputUboltLeg3 As Geometry3d
                outputUboltLeg3 = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, Me.DimUBDia.Value / 2,
                                                                       (Me.DimBPDia.Value / 2 +
                                                                        6 * Me.DimClampThk.Value))
                outputUboltLeg3.Transform(oMatrix)
                Me.SimplePhysical.Outputs("UboltLeg3") = outputUboltLeg3
            End If


            ' This matches UboltLeg2 on the −Y leg line, in the second clamp frame.
            If Me.DimBPDia.Value / 2 + (6 * Me.DimClampThk.Value) > 0 Then
                'U-Bolt leg4
                oTranslation = New Vector(0,
                                          -(Me.DimBPDia.Value + Me.DimUBDia.Value) / 2,
                                          0)
                oOrientation = New Vector(0,
                                          0,
                                          180 * Math.PI / 180)
                oMatrix = GetTransformationMatrix(oTranslation, oOrientation)
                oMatrix = oMatrix3 *oMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim outputUboltLeg4 As Geometry3d
                outputUboltLeg4 = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, Me.DimUBDia.Value / 2,
                                                                       (Me.DimBPDia.Value / 2 +
                                                                        6 * Me.DimClampThk.Value))
                outputUboltLeg4.Transform(oMatrix)
                Me.SimplePhysical.Outputs("UboltLeg4") = outputUboltLeg4
            End If

            'Top Matrix Calculations


            oTranslation = New Vector(0,
                                      0,
                                      DimBPLen.Value +
                                      Me.DimAPLen.Value)
            oOrientation = New Vector(0,
                                      0,
                                      DimPoleRot.Value)
            oMatrix1 = GetTransformationMatrix(oTranslation, oOrientation)

            'Hat
            oTranslation = New Vector(-0.030607,
                                      0,
                                      (Me.DimTHatDep.Value) + (Me.DimTHatDep.Value / 3))
            oOrientation = New Vector(0,
                                      -Me.DimTHatAngle.Value,
                                      0)
            oMatrixTHat = GetTransformationMatrix(oTranslation, oOrientation)

            'Hinge and Clamps and U-bolts
            oTranslation = New Vector(0,
                                      0,
                                      DimClOff1.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix2 = GetTransformationMatrix(oTranslation, oOrientation)

            oTranslation = New Vector(0,
                                      0,
                                      DimClOff2.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix3 = GetTransformationMatrix(oTranslation, oOrientation)


            'Top Matrix Calculations
            oTranslation = New Vector(0,
                                      0,
                                      DimBPLen.Value +
                                      Me.DimAPLen.Value)
            oOrientation = New Vector(0,
                                      0,
                                      DimPoleRot.Value)
            oMatrix1 = GetTransformationMatrix(oTranslation, oOrientation)

            'Hat
            oTranslation = New Vector(-0.030607,
                                      0,
                                      (Me.DimTHatDep.Value) + (Me.DimTHatDep.Value / 3))
            oOrientation = New Vector(0,
                                      -Me.DimTHatAngle.Value,
                                      0)
            oMatrixTHat = GetTransformationMatrix(oTranslation, oOrientation)

            'Hinge and Clamps and U-bolts
            oTranslation = New Vector(0,
                                      0,
                                      DimClOff1.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix2 = GetTransformationMatrix(oTranslation, oOrientation)

            oTranslation = New Vector(0,
                                      0,
                                      DimClOff2.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix3 = GetTransformationMatrix(oTranslation, oOrientation)

            'Top Matrix Calculations
            oTranslation = New Vector(0,
                                      0,
                                      DimBPLen.Value +
                                      Me.DimAPLen.Value)
            oOrientation = New Vector(0,
                                      0,
                                      DimPoleRot.Value)
            oMatrix1 = GetTransformationMatrix(oTranslation, oOrientation)

            'Hat
            oTranslation = New Vector(-0.030607,
                                      0,
                                      (Me.DimTHatDep.Value) + (Me.DimTHatDep.Value / 3))
            oOrientation = New Vector(0,
                                      -Me.DimTHatAngle.Value,
                                      0)
            oMatrixTHat = GetTransformationMatrix(oTranslation, oOrientation)

            'Hinge and Clamps and U-bolts
            oTranslation = New Vector(0,
                                      0,
                                      DimClOff1.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix2 = GetTransformationMatrix(oTranslation, oOrientation)

            oTranslation = New Vector(0,
                                      0,
                                      DimClOff2.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix3 = GetTransformationMatrix(oTranslation, oOrientation)

            'Top Matrix Calculations
            oTranslation = New Vector(0,
                                      0,
                                      DimBPLen.Value +
                                      Me.DimAPLen.Value)
            oOrientation = New Vector(0,
                                      0,
                                      DimPoleRot.Value)
            oMatrix1 = GetTransformationMatrix(oTranslation, oOrientation)

            'Hat
            oTranslation = New Vector(-0.030607,
                                      0,
                                      (Me.DimTHatDep.Value) + (Me.DimTHatDep.Value / 3))
            oOrientation = New Vector(0,
                                      -Me.DimTHatAngle.Value,
                                      0)
            oMatrixTHat = GetTransformationMatrix(oTranslation, oOrientation)

            'Hinge and Clamps and U-bolts
            oTranslation = New Vector(0,
                                      0,
                                      DimClOff1.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix2 = GetTransformationMatrix(oTranslation, oOrientation)

            oTranslation = New Vector(0,
                                      0,
                                      DimClOff2.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix3 = GetTransformationMatrix(oTranslation, oOrientation)

            'Top Matrix Calculations
            oTranslation = New Vector(0,
                                      0,
                                      DimBPLen.Value +
                                      Me.DimAPLen.Value)
            oOrientation = New Vector(0,
                                      0,
                                      DimPoleRot.Value)
            oMatrix1 = GetTransformationMatrix(oTranslation, oOrientation)

            'Hat
            oTranslation = New Vector(-0.030607,
                                      0,
                                      (Me.DimTHatDep.Value) + (Me.DimTHatDep.Value / 3))
            oOrientation = New Vector(0,
                                      -Me.DimTHatAngle.Value,
                                      0)
            oMatrixTHat = GetTransformationMatrix(oTranslation, oOrientation)

            'Hinge and Clamps and U-bolts
            oTranslation = New Vector(0,
                                      0,
                                      DimClOff1.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix2 = GetTransformationMatrix(oTranslation, oOrientation)

            oTranslation = New Vector(0,
                                      0,
                                      DimClOff2.Value)
            oOrientation = New Vector(0, 0, 0)
            oMatrix3 = GetTransformationMatrix(oTranslation, oOrientation)

        Catch ex As Exception
            ' A bare Throw passes the original exception and stack trace on to the caller
            ' unchanged.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each assembly output is handled in the same way. Outputs the user deleted are left alone. A
    ''' missing output is created. An existing output is re-evaluated unless the user has taken
    ''' control of it. Datum point and cable port do not depend on each other.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must come first, because both the creation and the evaluation of the cable port
            ' read _equipment.
            _equipment = CType(Occurrence, Equipment)

            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    ' Outputs whose behaviour the user controls keep the user's placement and are
                    ' not re-evaluated here.
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' The output can be deleted on its own only while the user controls it. Otherwise
                ' it stays tied to the assembly.
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' This follows the same pattern for the cable port, which reads the part number and
            ' placement matrix from _equipment.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
            End If

            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The port is created as index 1 on the equipment's part number, then sent through
    ''' EvaluateCablePort1. Creation and later re-evaluation therefore share one placement rule.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim nozzle As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        nozzle.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim result As BusinessObject = nozzle

        'Set the nozzle's properties
        EvaluateCablePort1(result)
        Return result
    End Function
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
        Dim nozzle As CablePort = CType(businessObject, CablePort)

        ' Free placement lets the location and normal set below decide where the port sits.
        nozzle.PortConstraint.PortPlacementType = PortPlacementType.FreePlacement
        Dim translation As Vector = New Vector(0, 0, 0)
        ' The translation is zero and the rotation is +90° about Y, which maps local X to (0, 0,
        ' −1). That rotated X becomes the port normal.
        Dim orientation As Vector = New Vector(0, Math.PI / 2, 0)
        ' GetTransformationMatrix is declared without a return type, so its Object result is cast
        ' to Matrix4X4 before it is combined with the equipment's placement.
        Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, orientation), Matrix4X4)
        ' The location is the origin of the combined matrix and the normal is its X axis. Both
        ' follow the equipment whenever it moves and the port is re-evaluated.
        nozzle.Location = matrix.Origin
        nozzle.NormalVector = matrix.XAxis

    End Sub


    ''' <summary>
    ''' The datum shape is created on the logical aspect with AxisDirection.Up at the local origin,
    ''' then pinned through EvaluateDatumPoint1.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim translation As New Position(0, 0, 0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.SimpleLogical, AxisDirection.Up, translation, False)

        Dim result As BusinessObject = shape
        EvaluateDatumPoint1(result)
        Return result
    End Function
    ''' <summary>
    ''' On every evaluation this re-pins the shape to the parent's origin, so a datum the assembly
    ''' still controls always returns to the equipment origin.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
        Dim shape As GenericShape = CType(businessObject, GenericShape)
        Dim translation As New Position(0, 0, 0)
        SetChildPositonRelativeToParent(shape, translation)
    End Sub

    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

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
        ' NPD (Nominal Pipe Diameter)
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

        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            Me.FlangeProjection = If(pipePortDef.TerminationClass = 5,
                                     pipePortDef.FlangeProjectionOrSocketOffset, 0)
            Me.SeatingDepth = If(pipePortDef.TerminationClass = 5,
                                 pipePortDef.SeatingOrGrooveOrSocketDepth, 0)
            Me.FlowDirection = pipePortDef.FlowDirection
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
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
