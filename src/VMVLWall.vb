' Builds a parametric fixture symbol for an equipment assembly. ConstructOutputs turns the ten
' catalog dimensions into solids in the physical aspect, and EvaluateAssembly creates or refreshes
' one datum point and three cable ports on the equipment occurrence. Both paths place pieces with
' GetTransformationMatrix, which packs a translation and a set of Euler angles into a 4x4 matrix.
' Most solids are placed relative to a head frame shifted DimHToWall along X, while the two arm
' solids run from the origin toward it. EvaluateAssembly stores the occurrence in _equipment
' before any port or datum code runs, because those helpers read its part number and matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' ConstructOutputs adds several named outputs only when their size expressions are positive, so
''' the set of physical outputs varies with the inputs.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs(), SymbolVersion("1.0.0.0")> Public Class VMVLWall
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the occurrence cast to Equipment. It is assigned at the top of EvaluateAssembly and
    ''' read by every CreateCablePort and EvaluateCablePort helper, so those helpers must not run
    ''' before that assignment.
    ''' </summary>
    Dim _equipment As Equipment

    ''' <summary>
    ''' Input indices run in order from 1 to 10. The numbers given in each InputDouble attribute are
    ''' the defaults used when the catalog supplies no value.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' With the defaults, DimArmDep minus DimHatDep is 0.117602 - 0.07112 = 0.046482. That
    ''' difference is the height of the lower arm block and also feeds the Z offset of cable ports 2
    ''' and 3.
    ''' </summary>
    <InputDouble(2, "DimArmDep", "Arm Depth", 0.117602)> Public DimArmDep As InputDouble 'Arm Depth	
    <InputDouble(3, "DimArmWid", "Arm Width", 0.118618)> Public DimArmWid As InputDouble 'Arm Width	
    <InputDouble(4, "DimHatDep", "Hat Depth", 0.07112)> Public DimHatDep As InputDouble 'Hat Depth	
    <InputDouble(5, "DimHatWid", "Hat Width", 0.295148)> Public DimHatWid As InputDouble 'Hat Width	
    <InputDouble(6, "DimHeadDep", "Head Depth", 0.287274)> Public DimHeadDep As InputDouble 'Head Depth	
    <InputDouble(7, "DimHeadDia", "Head Diameter", 0.258572)> Public DimHeadDia As InputDouble 'Head Diameter	
    <InputDouble(8, "DimHousDia", "Housing Diameter", 0.258572)> Public DimHousDia As InputDouble 'Housing Diameter	
    ''' <summary>
    ''' DimHToWall is the X distance from the origin to the head frame. It is the length of the
    ''' upper arm, and it guards whether that arm is emitted at all.
    ''' </summary>
    <InputDouble(9, "DimHToWall", "Head to Wall Distance", 0.225552)> Public DimHToWall As InputDouble 'Head to Wall Distance	
    ''' <summary>
    ''' DimLFLen is used only in the Housing size, through the difference DimLFLen minus DimHToWall,
    ''' which is 0.129032 with the defaults.
    ''' </summary>
    <InputDouble(10, "DimLFLen", "Light Fixture Length", 0.354584)> Public DimLFLen As InputDouble 'Light Fixture Length	

    ''' <summary>
    ''' The output names given here must match the names checked in EvaluateAssembly. The datum is
    ''' created under the same name, "DatumPoint1".
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Disabled)> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> Public CablePort3 As AssemblyOutput
    ''' <summary>
    ''' Every solid built in ConstructOutputs goes into this aspect's Outputs collection under a
    ''' fixed string key.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Converts Euler angles into a quaternion, then into a rotation block, with the translation
    ''' stored in slots 12 to 14. The X component is the roll angle, Y is the pitch and Z is the
    ''' yaw. For example, the angles (0, PI/2, 0) send local X to (0, 0, -1) and local Z to (1, 0,
    ''' 0), while Y is unchanged. The angles (0, 0, PI/2) send local X to +Y.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' Each angle is halved because the quaternion components use half-angle sines and cosines.
        ' The suffix 2 holds a sine and the suffix 1 holds a cosine.
        Dim CA2 As Double = Math.Sin(eulerAngles.Y / 2.0)
        Dim CA1 As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim CB2 As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim CB1 As Double = Math.Cos(eulerAngles.Z / 2.0)
        Dim CG2 As Double = Math.Sin(eulerAngles.X / 2.0)
        Dim CG1 As Double = Math.Cos(eulerAngles.X / 2.0)
        ' NP2 and NP1 are products shared by all four quaternion components; computing them once
        ' saves repeated multiplications.
        Dim NP2 As Double = CA1 * CB1
        Dim NP1 As Double = CA2 * CB2
        ' BG is the scalar part of the quaternion, and BH, BI and BJ are its X, Y and Z parts.
        Dim BH As Double = CG2 * NP2 - CG1 * NP1
        Dim BI As Double = CG1 * CA2 * CB1 + CG2 * CA1 * CB2
        Dim BJ As Double = CG1 * CA1 * CB2 - CG2 * CA2 * CB1
        Dim BG As Double = CG1 * NP2 + CG2 * NP1
        Dim oMatrix As New Matrix4X4()
        ' Slots 0 to 2 hold the image of the local X axis, slots 4 to 6 the image of Y, and slots
        ' 8 to 10 the image of Z. The code reads the X axis back from this layout as XAxis when it
        ' sets a port normal.
        oMatrix.SetIndexValue(0, BG * BG + BH * BH - BI * BI - BJ * BJ)
        oMatrix.SetIndexValue(1, 2.0 * BH * BI + 2.0 * BG * BJ)
        oMatrix.SetIndexValue(2, 2.0 * BH * BJ - 2.0 * BG * BI)
        oMatrix.SetIndexValue(3, 0.0)
        oMatrix.SetIndexValue(4, 2.0 * BH * BI - 2.0 * BG * BJ)
        oMatrix.SetIndexValue(5, BG * BG - BH * BH + BI * BI - BJ * BJ)
        oMatrix.SetIndexValue(6, 2.0 * BI * BJ + 2.0 * BG * BH)
        oMatrix.SetIndexValue(7, 0.0)
        oMatrix.SetIndexValue(8, 2.0 * BH * BJ + 2.0 * BG * BI)
        oMatrix.SetIndexValue(9, 2.0 * BI * BJ - 2.0 * BG * BH)
        oMatrix.SetIndexValue(10, BG * BG - BH * BH - BI * BI + BJ * BJ)
        oMatrix.SetIndexValue(11, 0.0)
        ' Slots 12 to 14 hold the translation as given; the rotation does not act on it. The
        ' cable-port code reads this position back as Origin.
        oMatrix.SetIndexValue(12, translation.X)
        oMatrix.SetIndexValue(13, translation.Y)
        oMatrix.SetIndexValue(14, translation.Z)
        oMatrix.SetIndexValue(15, 1)
        Return oMatrix
    End Function

    '----------------------------------------------------------------------
    ' Construct the symbol geometry.
    ' Geometry is calculated using parameters from the input catalog data.
    ' Use SymbolGeometryHelper to create geometric primitives.
    '----------------------------------------------------------------------
    Protected Overrides Sub ConstructOutputs()
        ' The Catch block only rethrows, so any failure in building the geometry reaches the
        ' caller with its original stack.
        Try
            ' One helper is reused for all the cylinders and the dish. Before each primitive it is
            ' given a fresh matrix, so placement comes only from the Transform call that follows.
            Dim oSymbolGeomHlpr As New SymbolGeometryHelper


            ' The upper arm is a rectangular bar DimArmWid wide and DimHatDep tall, extruded along
            ' +X from the origin for the full DimHToWall. It is skipped when that distance is zero
            ' or negative.
            If (DimHToWall.Value > 0) Then
                ' The profile is centred on Z = 0. Lifting it by half of DimHatDep makes the bar
                ' span Z from 0 to DimHatDep, which is 0 to 0.07112 with the defaults.
                Dim oTranslateVector As New Vector(0.0, 0.0, DimHatDep.Value / 2)
                Dim oEulerAngleVector As New Vector(0.0, 0, 0)
                Dim ArmTransformationMatrix As Matrix4X4 = GetTransformationMatrix(oTranslateVector, oEulerAngleVector)
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                Dim oPoints As New Collection(Of Position)
                ' These five points form a closed rectangle in the X = 0 plane, with the last
                ' point repeating the first. With the defaults, Y ranges over plus or minus
                ' 0.059309 and Z over plus or minus 0.03556.
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                oPoints.Add(New Position(0, DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                oPoints.Add(New Position(0, DimArmWid.Value / 2, DimHatDep.Value / 2, False))
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, DimHatDep.Value / 2, False))
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                ' The profile is projected along +X for DimHToWall, 0.225552 by default. The final
                ' True asks for a capped solid rather than an open tube.
                Dim oArm As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPoints), New Vector(1, 0, 0), (DimHToWall.Value), True)
                oArm.Transform(ArmTransformationMatrix)

                SimplePhysical.Outputs("Arm") = oArm

            End If


            ' The lower arm length is 75 percent of the gap between the origin and the near edge
            ' of the head. With the defaults, (0.225552 - 0.258572 / 2) * 0.75 gives about 0.0722.
            ' When the head radius reaches DimHToWall, the lower arm is omitted.
            If ((((DimHToWall.Value) - DimHeadDia.Value / 2) * 0.75 > 0)) Then
                ' The profile is centred on Z = 0 and then shifted down by half its height. It
                ' therefore spans Z from minus (DimArmDep - DimHatDep) to 0, which is -0.046482 to
                ' 0 with the defaults, and sits directly under the upper arm.
                Dim oTranslateVector As New Vector(0.0, 0.0, -(DimArmDep.Value - DimHatDep.Value) / 2)
                Dim oEulerAngleVector As New Vector(0.0, 0, 0)
                Dim ArmTransformationMatrix As Matrix4X4 = GetTransformationMatrix(oTranslateVector, oEulerAngleVector)
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                Dim oPoints As New Collection(Of Position)
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, -(DimArmDep.Value - DimHatDep.Value) / 2, False))
                oPoints.Add(New Position(0, DimArmWid.Value / 2, -(DimArmDep.Value - DimHatDep.Value) / 2, False))
                oPoints.Add(New Position(0, DimArmWid.Value / 2, (DimArmDep.Value - DimHatDep.Value) / 2, False))
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, (DimArmDep.Value - DimHatDep.Value) / 2, False))
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, -(DimArmDep.Value - DimHatDep.Value) / 2, False))
                ' The guard tests only the length, not the profile height DimArmDep - DimHatDep.
                Dim oArm As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPoints), New Vector(1, 0, 0), (((DimHToWall.Value) - DimHeadDia.Value / 2) * 0.75), True)
                oArm.Transform(ArmTransformationMatrix)

                SimplePhysical.Outputs("ArmLower") = oArm

            End If

            'Head Casting - outside solid
            Dim oHeadTranslateVector As New Vector(DimHToWall.Value, 0, 0)
            Dim oHeadEulerAngleVector As New Vector(0, 0, 0)

            ' Extra cylinder
            Dim CylinderTransformationMatrix As Matrix4X4

            ' This is a pure translation to (DimHToWall, 0, 0). Every later head part combines its
            ' own local matrix with it, so changing DimHToWall moves the whole head together.
            Dim oHeadTransformationMatrix As Matrix4X4 = GetTransformationMatrix(oHeadTranslateVector, oHeadEulerAngleVector)

            'Hat Cylinder
            If (DimHatDep.Value > 0) Then
                ' The hat is offset DimHatDep along the head's Z axis. The offset sits in the
                ' translation slots, so the rotation that follows does not turn it.
                Dim oHatTranslateVector As New Vector(0.0, 0.0, DimHatDep.Value)
                ' A rotation of PI/2 about Y sends local X to -Z and local Z to +X. The same angle
                ' vector is used for the lower hat, the housing and Lumenaire1.
                Dim oHatEulerAngleVector As New Vector(0.0, Math.PI / 2, 0)
                CylinderTransformationMatrix = GetTransformationMatrix(oHatTranslateVector, oHatEulerAngleVector)
                CylinderTransformationMatrix = oHeadTransformationMatrix * CylinderTransformationMatrix

                ' The size argument is half of DimHeadDia, 0.129286 with the defaults. The length
                ' is the full DimHatDep.
                Dim OHatCylinderDiameter As Double = DimHeadDia.Value / 2
                Dim OHatCylinderMaxLength As Double = DimHatDep.Value

                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                Dim oHatCylinder As Geometry3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, OHatCylinderDiameter, OHatCylinderMaxLength)
                oHatCylinder.Transform(CylinderTransformationMatrix)
                SimplePhysical.Outputs("Hat") = oHatCylinder

            End If

            'Lower Hat Cylinder
            If ((DimHatDep.Value * 0.8) > 0) Then
                ' The lower hat sits at the head-frame origin, with no Z offset.
                Dim oHatTranslateVector As New Vector(0.0, 0.0, 0.0)
                Dim oHatEulerAngleVector As New Vector(0.0, Math.PI / 2, 0)
                CylinderTransformationMatrix = GetTransformationMatrix(oHatTranslateVector, oHatEulerAngleVector)
                CylinderTransformationMatrix = oHeadTransformationMatrix * CylinderTransformationMatrix

                ' The lower hat is slightly narrower than the hat, at 0.98 times half of
                ' DimHeadDia, and shorter, at 0.8 times DimHatDep. Its guard is positive exactly
                ' when DimHatDep is positive.
                Dim OHatCylinderDiameter As Double = DimHeadDia.Value * 0.98 / 2
                Dim OHatCylinderMaxLength As Double = DimHatDep.Value * 0.8

                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                Dim oHatCylinder As Geometry3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, OHatCylinderDiameter, OHatCylinderMaxLength)
                oHatCylinder.Transform(CylinderTransformationMatrix)
                SimplePhysical.Outputs("HatLower") = oHatCylinder
            End If

            'First Hinge device
            Const ChockFaceToFace As Double = 0.0254
            ' The four hinge blocks differ only in the sign of Y, their Z offset of minus or plus
            ' a quarter of DimHatDep, and a radial factor of 0.98 for the lower pair and 0.99 for
            ' the upper pair.
            Dim oHingeTranslateVector As New Vector(0.0, DimHeadDia.Value / 2 * 0.98, -DimHatDep.Value / 4)
            ' The angles (PI, 0, PI/2) send local X to +Y, local Y to +X and local Z to -Z. This
            ' flips the lower hinges upside down relative to the upper ones, which use (0, 0,
            ' PI/2).
            Dim oHingeEulerAngleVector As New Vector(Math.PI, 0, Math.PI / 2)
            CylinderTransformationMatrix = GetTransformationMatrix(oHingeTranslateVector, oHingeEulerAngleVector)
            CylinderTransformationMatrix = oHeadTransformationMatrix * CylinderTransformationMatrix
            Dim oP3 As New Collection(Of Position)
            oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
            ' This is the outer face of a tapered block. It is ChockFaceToFace wide in X and spans
            ' Y from -DimHatDep/4 up by ChockFaceToFace/4. It stands at a height of (DimHatWid -
            ' DimHeadDia)/2 plus 2 percent of the head radius. With the defaults, that height is
            ' 0.018288 + 0.0025857, about 0.02087.
            oP3.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oP3.Add(New Position(-ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oP3.Add(New Position(-ChockFaceToFace / 2, ChockFaceToFace / 4 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oP3.Add(New Position(ChockFaceToFace / 2, ChockFaceToFace / 4 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oP3.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            Dim oPoints1 As New Collection(Of Position)
            ' The base face at Z = 0 has the same X width, but a full DimHatDep/2 in Y, which is
            ' plus or minus 0.01778 by default. Ruling this face to the smaller outer face gives
            ' the taper.
            oPoints1.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            oPoints1.Add(New Position(-ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            oPoints1.Add(New Position(-ChockFaceToFace / 2, (DimHatDep.Value / 2) / 2, 0))
            oPoints1.Add(New Position(ChockFaceToFace / 2, (DimHatDep.Value / 2) / 2, 0))
            oPoints1.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            ' The ruled surface joins the two closed rectangles point by point, so both lists must
            ' keep the same point order and the same count of five points. The True argument
            ' requests a capped result.
            Dim oHingeDevice As Geometry3d = New Ruled3d(New LineString3d(oP3), New LineString3d(oPoints1), True)
            ' This matrix only permutes the three axes cyclically and has no translation. It
            ' reorients the block's local axes before the hinge placement matrix is applied.
            Dim oHingeTransformationMatrix As Matrix4X4 = New Matrix4X4(New Double() {
                                          0, 1, 0, 0,
                                          0, 0, 1, 0,
                                          1, 0, 0, 0,
                                          0, 0, 0, 1}, True)
            ' Apply the transformation on the chock geometry to place it in the correct location
            oHingeDevice.Transform(CylinderTransformationMatrix * oHingeTransformationMatrix)
            SimplePhysical.Outputs("HingeLower1") = oHingeDevice

            'Second Hinge device
            oHingeTranslateVector = New Vector(0.0, -DimHeadDia.Value / 2 * 0.98, -DimHatDep.Value / 4)
            ' The second lower hinge mirrors the first in Y by using a negated yaw of -PI/2.
            oHingeEulerAngleVector = New Vector(Math.PI, 0, -Math.PI / 2)
            CylinderTransformationMatrix = GetTransformationMatrix(oHingeTranslateVector, oHingeEulerAngleVector)
            CylinderTransformationMatrix = oHeadTransformationMatrix * CylinderTransformationMatrix
            Dim op4 As New Collection(Of Position)
            oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
            op4.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            op4.Add(New Position(-ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            op4.Add(New Position(-ChockFaceToFace / 2, ChockFaceToFace / 4 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            op4.Add(New Position(ChockFaceToFace / 2, ChockFaceToFace / 4 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            op4.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            Dim op2 As New Collection(Of Position)
            op2.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            op2.Add(New Position(-ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            op2.Add(New Position(-ChockFaceToFace / 2, (DimHatDep.Value / 2) / 2, 0))
            op2.Add(New Position(ChockFaceToFace / 2, (DimHatDep.Value / 2) / 2, 0))
            op2.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))

            oHingeDevice = New Ruled3d(New LineString3d(op4), New LineString3d(op2), True)
            oHingeTransformationMatrix = New Matrix4X4(New Double() {
                                          0, 1, 0, 0,
                                          0, 0, 1, 0,
                                          1, 0, 0, 0,
                                          0, 0, 0, 1}, True)
            ' Apply the transformation on the chock geometry to place it in the correct location
            oHingeDevice.Transform(CylinderTransformationMatrix * oHingeTransformationMatrix)
            SimplePhysical.Outputs("HingeLower2") = oHingeDevice

            'Third Hinge device
            oHingeTranslateVector = New Vector(0.0, DimHeadDia.Value / 2 * 0.99, DimHatDep.Value / 4)
            ' The upper hinges use no roll, so they keep their local Z upright. They sit
            ' DimHatDep/4 above the head frame instead of below it.
            oHingeEulerAngleVector = New Vector(0.0, 0.0, Math.PI / 2)
            CylinderTransformationMatrix = GetTransformationMatrix(oHingeTranslateVector, oHingeEulerAngleVector)
            CylinderTransformationMatrix = oHeadTransformationMatrix * CylinderTransformationMatrix
            Dim op5 As New Collection(Of Position)
            oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
            ' The upper hinges stand out by only 1 percent of the head radius, against 2 percent
            ' for the lower pair. With the defaults, that height is about 0.01958.
            op5.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            op5.Add(New Position(-ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            op5.Add(New Position(-ChockFaceToFace / 2, ChockFaceToFace / 4 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            op5.Add(New Position(ChockFaceToFace / 2, ChockFaceToFace / 4 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            op5.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            Dim OP1 As New Collection(Of Position)
            OP1.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            OP1.Add(New Position(-ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            OP1.Add(New Position(-ChockFaceToFace / 2, (DimHatDep.Value / 2) / 2, 0))
            OP1.Add(New Position(ChockFaceToFace / 2, (DimHatDep.Value / 2) / 2, 0))
            OP1.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            oHingeDevice = New Ruled3d(New LineString3d(op5), New LineString3d(OP1), True)
            oHingeTransformationMatrix = New Matrix4X4(New Double() {
                                          0, 1, 0, 0,
                                          0, 0, 1, 0,
                                          1, 0, 0, 0,
                                          0, 0, 0, 1}, True)
            ' Apply the transformation on the chock geometry to place it in the correct location
            oHingeDevice.Transform(CylinderTransformationMatrix * oHingeTransformationMatrix)
            SimplePhysical.Outputs("HingeUpper1") = oHingeDevice


            'Fourth Hinge device
            oHingeTranslateVector = New Vector(0.0, -DimHeadDia.Value / 2 * 0.99, DimHatDep.Value / 4)
            ' The second upper hinge mirrors the first in Y by using a yaw of -PI/2.
            oHingeEulerAngleVector = New Vector(0.0, 0.0, -Math.PI / 2)
            CylinderTransformationMatrix = GetTransformationMatrix(oHingeTranslateVector, oHingeEulerAngleVector)
            CylinderTransformationMatrix = oHeadTransformationMatrix * CylinderTransformationMatrix
            Dim op6 As New Collection(Of Position)
            oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
            op6.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            op6.Add(New Position(-ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            op6.Add(New Position(-ChockFaceToFace / 2, ChockFaceToFace / 4 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            op6.Add(New Position(ChockFaceToFace / 2, ChockFaceToFace / 4 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            op6.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            Dim op7 As New Collection(Of Position)
            op7.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            op7.Add(New Position(-ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))
            op7.Add(New Position(-ChockFaceToFace / 2, (DimHatDep.Value / 2) / 2, 0))
            op7.Add(New Position(ChockFaceToFace / 2, (DimHatDep.Value / 2) / 2, 0))
            op7.Add(New Position(ChockFaceToFace / 2, -(DimHatDep.Value / 2) / 2, 0))

            oHingeDevice = New Ruled3d(New LineString3d(op6), New LineString3d(op7), True)
            oHingeTransformationMatrix = New Matrix4X4(New Double() {
                                          0, 1, 0, 0,
                                          0, 0, 1, 0,
                                          1, 0, 0, 0,
                                          0, 0, 0, 1}, True)
            ' Apply the transformation on the chock geometry to place it in the correct location
            oHingeDevice.Transform(CylinderTransformationMatrix * oHingeTransformationMatrix)
            SimplePhysical.Outputs("HingeUpper2") = oHingeDevice

            'Housing  Cylinder
            If ((DimHeadDep.Value - (DimHatDep.Value * 2.7)) > 0) Then
                ' The housing starts 1.2 times DimHatDep below the head frame, which is -0.085344
                ' with the defaults. It is emitted only when DimHeadDep exceeds 2.7 times
                ' DimHatDep; by default the length is 0.287274 - 0.192024 = 0.09525.
                Dim oHatTranslateVector As New Vector(0.0, 0.0, -(DimHatDep.Value * 1.2))
                Dim oHatEulerAngleVector As New Vector(0.0, Math.PI / 2, 0)
                CylinderTransformationMatrix = GetTransformationMatrix(oHatTranslateVector, oHatEulerAngleVector)
                CylinderTransformationMatrix = oHeadTransformationMatrix * CylinderTransformationMatrix

                ' Multiplying by 2.0 and then dividing by 2 leaves DimLFLen minus DimHToWall
                ' unchanged, which is 0.129032 with the defaults. This is the only place DimLFLen
                ' affects the geometry.
                Dim OHatCylinderDiameter As Double = (DimLFLen.Value - DimHToWall.Value) * 2.0 / 2
                Dim OHatCylinderMaxLength As Double = DimHeadDep.Value - (DimHatDep.Value * 2.7)

                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                Dim oHatCylinder As Geometry3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, OHatCylinderDiameter, OHatCylinderMaxLength)
                oHatCylinder.Transform(CylinderTransformationMatrix)
                SimplePhysical.Outputs("Housing") = oHatCylinder

            End If

            'Led
            Dim oLEDEllDishTranslateVector As New Vector(0, 0, -(DimHeadDep.Value - (DimHatDep.Value * 1.5)))
            ' The dish uses the same PI/2 rotation about Y as the cylinders. Its offset of
            ' -(DimHeadDep - 1.5 * DimHatDep) is -0.180594 with the defaults.
            Dim oLEDEllDishEulerAngleVector As New Vector(0, Math.PI / 2, 0)

            Dim LEDEllDiskTransformationMatrix As Matrix4X4

            LEDEllDiskTransformationMatrix = GetTransformationMatrix(oLEDEllDishTranslateVector, oLEDEllDishEulerAngleVector)

            LEDEllDiskTransformationMatrix = oHeadTransformationMatrix * LEDEllDiskTransformationMatrix

            oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
            ' The dish is always emitted. Its arguments are 0.8 times half of DimHeadDia,
            ' 0.1034288 by default, and half of DimHatDep, 0.03556, passed twice.
            Dim oLED As Geometry3d = oSymbolGeomHlpr.CreateEllipticalDish(Me.OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value / 2, DimHatDep.Value / 2)
            oLED.Transform(LEDEllDiskTransformationMatrix)
            SimplePhysical.Outputs("LED") = oLED


            If ((DimHatDep.Value * 0.4) > 0) Then
                ' Lumenaire1 sits 0.8 times DimHatDep below the head frame, -0.056896 by default.
                ' Its size argument is 0.7 times half of DimHeadDia, and its length is 0.4 times
                ' DimHatDep.
                Dim oHatTranslateVector As New Vector(0.0, 0.0, -(DimHatDep.Value * 0.8))
                Dim oHatEulerAngleVector As New Vector(0.0, Math.PI / 2, 0)
                CylinderTransformationMatrix = GetTransformationMatrix(oHatTranslateVector, oHatEulerAngleVector)
                CylinderTransformationMatrix = oHeadTransformationMatrix * CylinderTransformationMatrix

                Dim OHatCylinderDiameter As Double = DimHeadDia.Value * 0.7 / 2
                Dim OHatCylinderMaxLength As Double = (DimHatDep.Value * 0.4)

                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4())
                Dim oHatCylinder As Geometry3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, OHatCylinderDiameter, OHatCylinderMaxLength)
                oHatCylinder.Transform(CylinderTransformationMatrix)
                SimplePhysical.Outputs("Lumenaire1") = oHatCylinder
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub EvaluateAssembly()
        Try
            ' Set the private member

            _equipment = CType(Occurrence, Equipment)

            'Output
            ' Datum Point1 OUTPUT
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' Each output follows the same rule. If the user deleted it, it is left alone. If
                ' it is missing, it is created. Otherwise it is re-evaluated unless the user has
                ' taken control of its behavior.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1() ' Initially create the output
                Else
                    ' Skipping the update for a user-controlled output keeps the user's edits from
                    ' being overwritten on every evaluation.
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output) ' Update the output
                    End If
                End If
                ' The output may be deleted on its own only while the user controls its behavior.
                ' This flag is recomputed on each evaluation, so it follows changes in that
                ' control.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Cable Port1 OUTPUT
            If CablePort1.HasBeenDeletedByUser = False Then 'Outputs can be accessed from symbol evaluation code only when they are present
                ' The three cable-port blocks repeat the datum pattern. Each one calls its own
                ' Create and Evaluate pair, and the number passed to the CablePort constructor
                ' matches the output.
                If (CablePort1.Output Is Nothing) Then
                    CablePort1.Output = CreateCablePort1() ' Initially create the output
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output) ' Update the output
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Cable Port2 OUTPUT
            If CablePort2.HasBeenDeletedByUser = False Then 'Outputs can be accessed from symbol evaluation code only when they are present
                If (CablePort2.Output Is Nothing) Then
                    CablePort2.Output = CreateCablePort2() ' Initially create the output
                Else
                    If Not IsBehaviorControlledByUser(CablePort2.Output) Then
                        EvaluateCablePort2(CablePort2.Output) ' Update the output
                    End If
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Cable Port3 OUTPUT
            If CablePort3.HasBeenDeletedByUser = False Then 'Outputs can be accessed from symbol evaluation code only when they are present
                If (CablePort3.Output Is Nothing) Then
                    CablePort3.Output = CreateCablePort3() ' Initially create the output
                Else
                    If Not IsBehaviorControlledByUser(CablePort3.Output) Then
                        EvaluateCablePort3(CablePort3.Output) ' Update the output
                    End If
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If

            EvaluateWeightCG(MyBase.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The new port takes the equipment's part number, port number 1 and the equipment as its
    ''' parent. The helper then calls EvaluateCablePort1, so a newly created port is placed the same
    ''' way as an updated one.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' Create Cable Port1 object

        Dim oCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = oCablePort

        EvaluateCablePort1(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' The port is placed through the equipment's matrix, so it follows the equipment when it is
    ''' moved or rotated. The placement type is reset on every evaluation, not only at creation.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' Cast to the business objet type
        Dim oCablePort As CablePort = CType(businessObject, CablePort)

        oCablePort.PortConstraint.PortPlacementType = PortPlacementType.PortPlacementType_PlaneToPlane

        ' Get the Port's current Location
        Dim oPos1 As New Vector((DimHToWall.Value - DimHeadDia.Value / 2) * 0.75 / 2, 0, DimHatDep.Value)
        ' The port sits halfway along the lower arm length, about 0.0361 with the defaults, on the
        ' arm centreline at Z = DimHatDep. The angle (0, PI/2, 0) turns local X to -Z before the
        ' equipment matrix is applied.
        Dim locAngle As New Vector(0.0, Math.PI / 2, 0)
        ' The local matrix is combined with the equipment matrix. The port's Location and
        ' NormalVector are read from the Origin and XAxis of the result, so the normal is the
        ' rotated local X axis.
        Dim AxisLoc As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(oPos1, locAngle)

        'Set the evaluated Location and NormalVector
        oCablePort.Location = AxisLoc.Origin
        oCablePort.NormalVector = AxisLoc.XAxis
    End Sub

    ''' <summary>
    ''' This follows the same pattern as CreateCablePort1, with port number 2, and ends in
    ''' EvaluateCablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        ' Create Cable Port2 object

        Dim oCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As BusinessObject = oCablePort

        EvaluateCablePort2(businessObject)

        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        ' Cast to the business objet type
        Dim oCablePort As CablePort = CType(businessObject, CablePort)

        oCablePort.PortConstraint.PortPlacementType = PortPlacementType.PortPlacementType_PlaneToPlane

        ' Get the Port's current Location
        Dim oPos1 As New Vector((DimHToWall.Value - DimHeadDia.Value / 2) * 0.75 / 2, DimArmWid.Value / 2, (DimHatDep.Value / 2) - (DimArmDep.Value - DimHatDep.Value) / 2)
        ' The yaw of PI/2 turns local X to +Y. The position is on the +Y side face at DimArmWid/2,
        ' at a height midway between the bottom of the lower arm and the top of the upper arm.
        ' With the defaults, that height is (0.07112 - 0.046482) / 2 = 0.012319.
        Dim locAngle As New Vector(0.0, 0, Math.PI / 2)
        Dim AxisLoc As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(oPos1, locAngle)

        'Set the evaluated Location and NormalVector
        oCablePort.Location = AxisLoc.Origin
        oCablePort.NormalVector = AxisLoc.XAxis
    End Sub

    ''' <summary>
    ''' This follows the same pattern as CreateCablePort1, with port number 3, and ends in
    ''' EvaluateCablePort3.
    ''' </summary>
    Private Function CreateCablePort3() As BusinessObject
        ' Create Cable Port3 object

        Dim oCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = CablePort3.Output
        Dim businessObject As BusinessObject = oCablePort

        EvaluateCablePort3(businessObject)

        Return businessObject
    End Function

    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        ' Cast to the business objet type
        Dim oCablePort As CablePort = CType(businessObject, CablePort)

        oCablePort.PortConstraint.PortPlacementType = PortPlacementType.PortPlacementType_PlaneToPlane

        ' Get the Port's current Location
        Dim oPos1 As New Vector((DimHToWall.Value - DimHeadDia.Value / 2) * 0.75 / 2, -DimArmWid.Value / 2, (DimHatDep.Value / 2) - (DimArmDep.Value - DimHatDep.Value) / 2)
        ' The position mirrors port 2 across Y, at -DimArmWid/2 and the same midway height of
        ' 0.012319 by default. It uses the same angle vector as port 2.
        Dim locAngle As New Vector(0.0, 0, Math.PI / 2)
        Dim AxisLoc As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(oPos1, locAngle)

        'Set the evaluated Location and NormalVector
        oCablePort.Location = AxisLoc.Origin
        oCablePort.NormalVector = AxisLoc.XAxis
    End Sub

    ''''Datum Point Subs

    ' Create Datum Point1 object
    Private Function CreateDatumPoint1() As BusinessObject

        ' This shows how to create a datum shape which can be used as a position reference or dimensional reference.

        Dim oConnPoint1Pos As New Position(0, 0, 0)
        ' The datum is created in the Simple aspect, along the Z axis, at the local origin, under
        ' the same name as its output field.
        Dim oGeneric As GenericShape = _
                 MyBase.CreateDatumShape("DatumPoint1", AspectID.Simple, AxisDirection.Z, oConnPoint1Pos, False)

        Dim businessObject As BusinessObject = oGeneric

        ' Calling the evaluate routine right away keeps the first placement identical to later
        ' updates.
        EvaluateDatumPoint1(businessObject)
        Return businessObject

    End Function

    ''' <summary>
    ''' The datum is reset to the parent's origin on every evaluation unless the user controls it.
    ''' Any other position the user gives it is otherwise replaced on the next evaluation.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        ' This shows how to update a datum shape. In this case the shape is placed at the origin.

        Dim oGeneric As GenericShape = CType(businessObject, GenericShape)
        Dim oConnPoint1Pos As New Position(0, 0, 0)
        MyBase.SetChildPositonRelativeToParent(oGeneric, oConnPoint1Pos)
    End Sub

    'Returns the arc tangent of the given value
    Private Function ArcTan(ByVal d As Double) As Double
        Dim a As Double
        a = Math.Atan(d)
        Return a
    End Function

    Private Class PipingPort
        Public ID As String
        Public NPD As Double
        Public NPDUnitType As String
        Public EndPreparation As Long
        Public RatingPractice As Long
        Public PressureRating As Long
        Public SchedulePractice As Long
        Public ScheduleThickness As Long
        Public EndPractice As Long
        Public EndStandard As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        Public FlangeProjection As Double
        Public SeatingDepth As Double
        Public FlangeProjectionOrSocketOffset As Double
        Public RaisedFaceOrSocketDiameter As Double
        Public SeatingOrGrooveOrSocketDepth As Double
        Public FlowDirection As Long
        Public LinerThicknessAtFaceOfFlange As Double
        Public LinerThicknessAtInsideDiameter As Double
        Public PipingInsideDiameter As Double
        Public PipingOutsideDiameter As Double
        Public PipingPointBasis As Long
        Public PortIndex As Long
        Public ReinforcedWallThickness As Double
        Public TerminationClass As Long
        Public TerminationSubClass As Long
        Public WallThicknessOrGrooveSetback As Double

        'Constructor for a outside diameter tube (OD tube) Piping Port
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            If pipePortDef.TerminationClass = MemberTerminationClass.Flange Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0.0
                SeatingDepth = 0.0
            End If
            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            NPD = pipePortDef.NPD.Size
            NPDUnitType = pipePortDef.NPD.Units
            PipingInsideDiameter = pipePortDef.PipingInsideDiameter
            PipingOutsideDiameter = pipePortDef.PipingOutsideDiameter
            PipingPointBasis = pipePortDef.PipingPointBasis
            PortIndex = pipePortDef.PortIndex
            PressureRating = pipePortDef.PressureRating
            RaisedFaceOrSocketDiameter = pipePortDef.RaisedFaceOrSocketDiameter
            RatingPractice = pipePortDef.RatingPractice
            ReinforcedWallThickness = pipePortDef.ReinforcedWallThickness
            SchedulePractice = pipePortDef.SchedulePractice
            ScheduleThickness = pipePortDef.ScheduleThickness
            SeatingOrGrooveOrSocketDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            TerminationClass = pipePortDef.TerminationClass
            TerminationSubClass = pipePortDef.TerminationSubClass
            WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback
        End Sub

    End Class

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
