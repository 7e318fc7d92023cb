' Builds the parametric 3D model of an equipment assembly from six numeric inputs and keeps one
' datum point and two cable ports in step with those inputs. ConstructOutputs creates swept
' rectangles, cylinders, revolved rings and trapezoids around a local origin. It places each one
' with 4×4 matrices from GetTransformationMatrix and stores it as a named output of the Physical
' aspect. EvaluateAssembly stores the occurrence in _equipment, then creates or re-evaluates
' DatumPoint1, CablePort1 and CablePort2. The port methods read _equipment, so that assignment
' must come first. Every size and offset is an expression in A, H, OC_B, OC_H, W and DimRotAngle.
Imports System
Imports System.Collections.ObjectModel
Imports System.Linq
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

<CacheOption(CacheOptionType.NonCached)>
<VariableOutputs>
<SymbolVersion("1.0.0.0")>
Public Class LLA_OC
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the occurrence cast to equipment. It is assigned only at the start of EvaluateAssembly
    ''' and stays Nothing until then. The cable-port methods read its part number and placement
    ''' matrix from it.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment
    '''''''''''''''''''''''''''''''''''''''''''''''''''
    'Defining Inputs
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Inputs are numbered 1 to 7 in declaration order, and each double carries a name, a label and
    ''' a default. The worked numbers in later comments use these defaults: A = 0.719582, H =
    ''' 0.06858, OC_B = 0.66802, OC_H = 0.1651, W = 0.157988 and a rotation angle of 0.
    ''' </summary>
    <InputDouble(2, "DimMLLA_A", "Length", 0.719582)>
    Public DimMLLA_A As InputDouble
    <InputDouble(3, "DimMLLA_H", "Height", 0.06858)>
    Public DimMLLA_H As InputDouble
    <InputDouble(4, "DimMLLA_OC_B", "B", 0.66802)>
    Public DimMLLA_OC_B As InputDouble
    <InputDouble(5, "DimMLLA_OC_H", "H", 0.1651)>
    Public DimMLLA_OC_H As InputDouble
    <InputDouble(6, "DimMLLA_W", "Width", 0.157988)>
    Public DimMLLA_W As InputDouble
    ''' <summary>
    ''' Fed as the X Euler angle into GetTransformationMatrix, which passes it through Sin and Cos,
    ''' so it is read as radians. It turns Body, Body2, Housing, LED and the four Terminal
    ''' cylinders. The bolts, Offset parts and cable ports do not use it.
    ''' </summary>
    <InputDouble(7, "DimRotAngle", "LED Rotation Angle", 0)>
    Public DimRotAngle As InputDouble


    '''''''''''''''''''''''''''''''''''''''''''''''''''
    'Defining Outputs

    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE")>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Filled in EvaluateAssembly: CablePort1 is placed at x = −A/2 and CablePort2 at x = +A/2,
    ''' both at the same height.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Editable)>
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Editable)>
    Public CablePort2 As AssemblyOutput


    '''''''''''''''''''''''''''''''''''''''''''''''''''
    'Defining Aspects

    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Returns Matrix from Translation matrix and Euler angles.
    ''' </summary>
    ''' <param Name="translation">Translation part of the matrix</param>
    ''' <param Name="eulerAngles">Euler angles (in radian) for rotation</param>
    ''' <returns>Matrix</returns>
    Private Function GetTransformationMatrix(ByVal translation As Ingr.SP3D.Common.Middle.Vector, ByVal eulerAngles As Ingr.SP3D.Common.Middle.Vector)
        ' Takes sines and cosines of half of each Euler angle (radians). From these, q2, q3, q4
        ' and q5 below are the x, y, z and w parts of the unit quaternion for the rotation
        ' Rz(Z)·Ry(Y)·Rx(X), that is, X first, then Y, then Z about fixed axes.
        Dim sb As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cb As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sc As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cc As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sa As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim ca As Double = System.Math.Cos(eulerAngles.X / 2)

        ' q0 and q1 are shared products of the Y and Z half-angle terms, reused by q2 and q5 so
        ' the X half-angle is mixed in only once.
        Dim q0 As Double = cb * cc
        Dim q1 As Double = sb * sc
        Dim q2 As Double = sa * q0 - ca * q1
        Dim q3 As Double = ca * sb * cc + sa * cb * sc
        Dim q4 As Double = ca * cb * sc - sa * sb * cc
        Dim q5 As Double = ca * q0 + sa * q1

        Dim matrix As New Ingr.SP3D.Common.Middle.Matrix4X4
        ' Entries 0–2, 4–6 and 8–10 receive the images of the X, Y and Z unit axes under that
        ' rotation, written from the quaternion. Example: angles (0, π, 0) give q3 = 1 and the
        ' other parts 0. Entries 0, 5 and 10 then become −1, 1 and −1: a half-turn about Y that
        ' reverses X and Z.
        matrix.SetIndexValue(0, q5 * q5 + q2 * q2 - q3 * q3 - q4 * q4)
        matrix.SetIndexValue(1, 2 * q2 * q3 + 2 * q5 * q4)
        matrix.SetIndexValue(2, 2 * q2 * q4 - 2 * q5 * q3)
        ' Entries 3, 7 and 11 are zero and entry 15 is one, so the matrix has no projective part
        ' and only rotates and translates.
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, 2 * q2 * q3 - 2 * q5 * q4)
        matrix.SetIndexValue(5, q5 * q5 - q2 * q2 + q3 * q3 - q4 * q4)
        matrix.SetIndexValue(6, 2 * q3 * q4 + 2 * q5 * q2)
        matrix.SetIndexValue(7, 0)
        ' With angles (0, π/2, 0), entry 2 is −1 and entry 8 is +1 while entries 0 and 10 are 0.
        ' The X axis goes to −Z and the Z axis to +X. This is the quarter turn used for every bolt
        ' and for Offset2.
        matrix.SetIndexValue(8, 2 * q2 * q4 + 2 * q5 * q3)
        matrix.SetIndexValue(9, 2 * q3 * q4 - 2 * q5 * q2)
        matrix.SetIndexValue(10, q5 * q5 - q2 * q2 - q3 * q3 + q4 * q4)
        matrix.SetIndexValue(11, 0)
        ' Entries 12–14 hold the translation unchanged by the rotation part. The result therefore
        ' turns an object about its own origin and shifts it by the given vector.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)
        Return matrix

    End Function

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
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            If pipePortDef.TerminationClass = Ingr.SP3D.ReferenceData.Middle.CONNECTION_TERMINATION_TYPE.SCREWED Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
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

    ''' <summary>
    ''' ConstructOutputs
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim oSDGeomHelper As Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
        Dim translationPOSVector As Ingr.SP3D.Common.Middle.Vector
        Dim rotationVector As Ingr.SP3D.Common.Middle.Vector
        Dim oProjection3d As Ingr.SP3D.Common.Middle.Geometry3d
        Dim profilePoints As Collection(Of Ingr.SP3D.Common.Middle.Position)
        Try
            oSDGeomHelper = New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper()
            ' Scratch matrices shared by every part. finalVolume holds one part's full placement
            ' at a time. movedVolume is the common vertical shift, and rotation is the DimRotAngle
            ' turn. movedBolt and movedBolt2 are the frames of the two bolt groups at either end.
            Dim finalVolume As New Ingr.SP3D.Common.Middle.Matrix4X4()
            Dim movedVolume As New Ingr.SP3D.Common.Middle.Matrix4X4()
            Dim rotation As New Ingr.SP3D.Common.Middle.Matrix4X4()
            Dim movedBolt As New Ingr.SP3D.Common.Middle.Matrix4X4()
            Dim movedBolt2 As New Ingr.SP3D.Common.Middle.Matrix4X4()

            ' Shifts every part by z = H/1.5/2 + (H − H/1.5) − OC_H. This reduces to 2H/3 − OC_H
            ' because H/1.8 + (H − H/1.8 − (H − H/1.5)) is just H/1.5. Defaults give 0.02286 +
            ' 0.02286 − 0.1651 = −0.11938. EvaluateCablePort1 and EvaluateCablePort2 place the
            ' ports at this same height.
            translationPOSVector = New Vector(0, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2 + DimMLLA_H.Value - DimMLLA_H.Value / 1.5 - DimMLLA_OC_H.Value)
            rotationVector = New Vector(0, 0, 0)
            movedVolume = GetTransformationMatrix(translationPOSVector, rotationVector)


            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            ' A pure turn about X by DimRotAngle with zero translation. Only the parts from Body
            ' through Terminal4 compose it into their placement.
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(DimRotAngle.Value, 0, 0)
            rotation = GetTransformationMatrix(translationPOSVector, rotationVector)

            ''''''''''''''''''''''''

            If DimMLLA_OC_B.Value > 0 Then
                ' Body is a W by H/1.8 rectangle (0.157988 × 0.0381) in the local YZ plane, swept
                ' OC_B = 0.66802 along +X. Starting it at x = −OC_B/2 = −0.33401 lets it run to
                ' +0.33401, centred on the origin. The z offset −H/18 = −0.00381 puts its top face
                ' at −0.00381 + 0.01905 = 0.01524 and its underside at −0.02286.
                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-DimMLLA_OC_B.Value / 2, 0, -DimMLLA_H.Value / 18)

                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                ' Composes the part's local placement with rotation and then with movedVolume, in
                ' that order. Matrix products do not commute, so swapping the factors would change
                ' where parts land once DimRotAngle is not zero, because the turn would then also
                ' swing movedVolume's Z shift.
                finalVolume = rotation * finalVolume
                finalVolume = movedVolume * finalVolume

                ' Each block resets the helper's active matrix before creating geometry. No matrix
                ' from an earlier part carries over, and placement comes only from the Transform
                ' call.
                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Create create the profile and project it
                profilePoints = New Collection(Of Ingr.SP3D.Common.Middle.Position)()

                ' The fifth point repeats the first to close the outline; LineString3d turns the
                ' five points into the profile that Projection3d sweeps.
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimMLLA_W.Value / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, DimMLLA_W.Value / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, DimMLLA_W.Value / 2, (DimMLLA_H.Value / 1.8) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimMLLA_W.Value / 2, (DimMLLA_H.Value / 1.8) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimMLLA_W.Value / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                oProjection3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(profilePoints), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_OC_B.Value, True)

                ' Transform applies the composed placement to the finished solid, which is built
                ' around the local origin.
                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as body
                '==========================================================================================================

                SimplePhysical.Outputs("Body") = oProjection3d
            End If
            If DimMLLA_OC_B.Value > 0 Then
                ' Body2 has the same X span as Body. Its centre z = 0.00381 + 0.01905 − 0.00381 =
                ' 0.01905, and with a half-height of 0.00381 its underside sits at 0.01524,
                ' exactly on Body's top face.
                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2 + (DimMLLA_H.Value / 1.8) / 2 - DimMLLA_H.Value / 18)

                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = rotation * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Create create the profile and project it
                profilePoints = New Collection(Of Ingr.SP3D.Common.Middle.Position)()

                ' The profile is W/1.75 = 0.090279 wide. H − H/1.8 − (H − H/1.5) reduces to H/1.5
                ' − H/1.8 = H/9 = 0.00762, so each side reaches 0.00381 from the centre.
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, DimMLLA_W.Value / 1.75 / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, DimMLLA_W.Value / 1.75 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_W.Value / 1.75) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                oProjection3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(profilePoints), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_OC_B.Value, True)

                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as body2
                '==========================================================================================================

                SimplePhysical.Outputs("Body2") = oProjection3d
            End If

            ' The guard H*1.8 > 0 holds exactly when H > 0. The sweep length below is the same
            ' product, 0.123444 with defaults.
            If DimMLLA_H.Value * 1.8 > 0 Then
                ' With t = (A − A/1.08)/12 = 0.004442, x simplifies to OC_B/2 − 2t = 0.33401 −
                ' 0.00888 = 0.325126. z = −0.00762 − 0.01905 − 0.00381 = −0.03048. The half-turn
                ' about Y reverses the local +X sweep, so Housing runs from 0.325126 back toward
                ' −X to about 0.201682.
                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 - (DimMLLA_A.Value / 2 - DimMLLA_OC_B.Value / 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 3, 0, -((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2 - DimMLLA_H.Value / 1.8 / 2 - DimMLLA_H.Value / 18)
                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = rotation * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Create create the profile and project it
                profilePoints = New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                ' The profile is W/1.2 = 0.131657 wide and (H − H/1.5)/1.5 = 0.01524 high. Around
                ' centre z −0.03048 it spans −0.0381 to −0.02286, so its top meets Body's
                ' underside at −0.02286. The half-turn only swaps the sign of these symmetric Y
                ' and Z values.
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_W.Value / 1.2) / 2, -((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, DimMLLA_W.Value / 1.2 / 2, -((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, DimMLLA_W.Value / 1.2 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_W.Value / 1.2) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_W.Value / 1.2) / 2, -((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2, False))
                oProjection3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(profilePoints), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_H.Value * 1.8, True)

                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as body
                '==========================================================================================================

                SimplePhysical.Outputs("Housing") = oProjection3d
            End If

            ' The LED length is OC_B − 1.8H − 1.5g, where g = A/2 − OC_B/2 − t = 0.021339 is the
            ' part of each end margin not taken by t. Defaults give 0.66802 − 0.123444 − 0.032009
            ' = 0.512567. The sweep repeats this expression, so the guard skips the part whenever
            ' Housing and the margins would leave zero or negative length.
            If DimMLLA_OC_B.Value - DimMLLA_H.Value * 1.8 - (DimMLLA_A.Value / 2 - DimMLLA_OC_B.Value / 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) * 1.5 > 0 Then

                ' x = −A/2 + g + 3t = −0.359791 + 0.021339 + 0.013326 = −0.325126, the negative of
                ' Housing's start. Sweeping +X by 0.512567 ends near 0.187441, leaving about
                ' 0.0142 before Housing's inner end. z = −0.01143 − 0.01905 − 0.00381 = −0.03429.
                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-DimMLLA_A.Value / 2 + (DimMLLA_A.Value / 2 - DimMLLA_OC_B.Value / 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 3, 0, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2 - DimMLLA_H.Value / 1.8 / 2 - DimMLLA_H.Value / 18)
                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = rotation * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Create create the profile and project it
                profilePoints = New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                ' The profile is W/1.2 wide and H − H/1.5 = H/3 = 0.02286 high. Around centre z
                ' −0.03429 it spans −0.04572 to −0.02286, so LED also touches Body's underside but
                ' reaches lower than Housing.
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_W.Value / 1.2) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, DimMLLA_W.Value / 1.2 / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, DimMLLA_W.Value / 1.2 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_W.Value / 1.2) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_W.Value / 1.2) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                oProjection3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(profilePoints), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_OC_B.Value - DimMLLA_H.Value * 1.8 - (DimMLLA_A.Value / 2 - DimMLLA_OC_B.Value / 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) * 1.5, True)

                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as <Body name="LED">
                '==========================================================================================================

                SimplePhysical.Outputs("LED") = oProjection3d
            End If

            ' t = (A − A/1.08)/12 is positive whenever A is. By the definition of g, A/2 = OC_B/2
            ' + t + g, which is 0.33401 + 0.004442 + 0.021339 = 0.359791. Terminal sits at x = A/2
            ' − g = OC_B/2 + t = 0.338452. Its two size arguments are H/1.5/2 = 0.02286, using the
            ' same reduction as movedVolume, and t.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then
                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 - ((DimMLLA_A.Value - DimMLLA_OC_B.Value) / 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12), 0, 0)
                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = rotation * finalVolume
                finalVolume = movedVolume * finalVolume
                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as <Body name="Terminal">
                '==========================================================================================================

                SimplePhysical.Outputs("Terminal") = oProjection3d
            End If

            ' Terminal2 is placed at x = A/2 = 0.359791, where CablePort2 sits. Its size arguments
            ' are H/1.5/1.5/2 = 0.01524 and g = 0.021339. It is skipped when OC_B/2 + t already
            ' reaches A/2, leaving no room.
            If (DimMLLA_A.Value - DimMLLA_OC_B.Value) / 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then
                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2, 0, 0)
                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = rotation * finalVolume
                finalVolume = movedVolume * finalVolume
                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 2, (DimMLLA_A.Value - DimMLLA_OC_B.Value) / 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as <Body name="Terminal">
                '==========================================================================================================

                SimplePhysical.Outputs("Terminal2") = oProjection3d
            End If

            ' Terminal3 repeats Terminal at the other body end, x = −OC_B/2 = −0.33401, with the
            ' same half-turn about Y and the same sizes.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then
                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-DimMLLA_OC_B.Value / 2, 0, 0)
                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = rotation * finalVolume
                finalVolume = movedVolume * finalVolume
                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as <Body name="Terminal">
                '==========================================================================================================

                SimplePhysical.Outputs("Terminal3") = oProjection3d
            End If
            ' Terminal4 mirrors Terminal2 at x = −A/2, where CablePort1 sits, without a turn. Its
            ' guard is the same g > 0 test, written as A/2 − OC_B/2 − t.
            If DimMLLA_A.Value / 2 - DimMLLA_OC_B.Value / 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then

                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-DimMLLA_A.Value / 2, 0, 0)
                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = rotation * finalVolume
                finalVolume = movedVolume * finalVolume
                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 2, DimMLLA_A.Value / 2 - DimMLLA_OC_B.Value / 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as <Body name="Terminal">
                '==========================================================================================================

                SimplePhysical.Outputs("Terminal4") = oProjection3d
            End If

            ' Sets up the first bolt-group frame at x = −3.5H/12 − OC_B/2 = −0.0200025 − 0.33401 =
            ' −0.3540125 and z = H/1.5/1.55·1.162 ≈ 0.034275, with no turn. Parts below compose
            ' with this instead of rotation, so DimRotAngle leaves them where they are.
            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value / 12 * 3.5) - DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedBolt = GetTransformationMatrix(translationPOSVector, rotationVector)
            ' Guards of the form H/n > 0 are all equivalent to H > 0. For Bolt1 the OC_H terms
            ' cancel, leaving z = −H + H/14 = −0.063681. Its sizes are H/16 = 0.0042863 and H/14 =
            ' 0.0048986.
            If DimMLLA_H.Value / 14 > 0 Then 'Bolt
                translationPOSVector = New Vector(0, 0, -DimMLLA_H.Value + DimMLLA_OC_H.Value + DimMLLA_H.Value / 14 - DimMLLA_OC_H.Value)
                rotationVector = New Vector(0, 1.5707963267948966, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                ' The order is movedBolt and then movedVolume, with no rotation factor; every bolt
                ' and Offset part follows this pattern with its group's frame.
                finalVolume = movedBolt * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 14)
                oProjection3d.Transform(finalVolume)
                SimplePhysical.Outputs("Bolt1") = oProjection3d
            End If

            If DimMLLA_H.Value / 10 > 0 Then 'Bolt
                ' OC_H cancels again, so z = −H + H/10 + H/14 = −0.056823, exactly H/10 above
                ' Bolt1's offset. The sizes are H/20 = 0.003429 and H/10 = 0.006858.
                translationPOSVector = New Vector(0, 0, -DimMLLA_H.Value + DimMLLA_OC_H.Value + DimMLLA_H.Value / 10 - DimMLLA_OC_H.Value + DimMLLA_H.Value / 14)
                rotationVector = New Vector(0, 1.5707963267948966, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = movedBolt * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 10 / 2, DimMLLA_H.Value / 10)
                oProjection3d.Transform(finalVolume)
                SimplePhysical.Outputs("Bolt2") = oProjection3d
            End If

            If DimMLLA_H.Value / 8 > 0 Then 'Bolt
                ' Bolt3 is offset +3.5H/12 = 0.0200025 in X, the same amount movedBolt subtracts.
                ' Its z = −H + OC_H = 0.09652 keeps OC_H, unlike Bolt1 and Bolt2. The sizes are
                ' H/24 = 0.0028575 and H/8 = 0.0085725.
                translationPOSVector = New Vector(DimMLLA_H.Value / 12 * 3.5, 0, -DimMLLA_H.Value + DimMLLA_OC_H.Value)
                rotationVector = New Vector(0, 1.5707963267948966, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = movedBolt * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 12 / 2, DimMLLA_H.Value / 8)
                oProjection3d.Transform(finalVolume)
                SimplePhysical.Outputs("Bolt3") = oProjection3d
            End If

            'Offset Body
            If DimMLLA_H.Value / 2 > 0 Then

                ' Offset is an H/1.6 by H/8 rectangle (0.0428625 × 0.0085725) swept H/2 = 0.03429
                ' along +X. It sits at x = −H/16 = −0.0042863 and z = −H/16 − H + OC_H = 0.0922337
                ' in the bolt-group frame. The guard again means H > 0.
                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value / 8) / 2, 0, -(DimMLLA_H.Value / 8) / 2 - DimMLLA_H.Value + DimMLLA_OC_H.Value)
                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = movedBolt * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Create create the profile and project it
                profilePoints = New Collection(Of Ingr.SP3D.Common.Middle.Position)()

                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 1.6) / 2, -(DimMLLA_H.Value / 8) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 1.6) / 2, -(DimMLLA_H.Value / 8) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 1.6) / 2, DimMLLA_H.Value / 8 / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 1.6) / 2, DimMLLA_H.Value / 8 / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 1.6) / 2, -(DimMLLA_H.Value / 8) / 2, False))
                oProjection3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(profilePoints), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_H.Value / 2, True)

                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as <Body name="Offset">
                '==========================================================================================================

                SimplePhysical.Outputs("Offset") = oProjection3d
            End If
            Dim DimMLLA_OuterBody As Boolean = True
            ' Offset2 is built on every run. Its Y shift, −H/1.5/1.55 ≈ −0.0294968, is the
            ' negative of the revolution centre's Y below. A turn about Y leaves Y unchanged, so
            ' the ring's axis ends on y = 0. The z offset is −H/3 − H/9 = −0.02286 − 0.00762 =
            ' −0.03048.
            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, -((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55), -((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 1.5707963267948966, 0)
            finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

            finalVolume = movedBolt * finalVolume
            finalVolume = movedVolume * finalVolume
            oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

            profilePoints = New Collection(Of Ingr.SP3D.Common.Middle.Position)()
            ' The profile is an H/2.3 by H/8 rectangle (0.0298174 × 0.0085725) centred on the
            ' local origin. Revolving it about an axis 0.0294968 away in Y sweeps a ring from
            ' about 0.0146 to 0.0444 out from that axis.
            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 2.3) / 2, -(DimMLLA_H.Value / 8) / 2))
            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 2.3) / 2, (DimMLLA_H.Value / 8) / 2))

            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 2.3) / 2, (DimMLLA_H.Value / 8) / 2))
            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 2.3) / 2, -(DimMLLA_H.Value / 8) / 2))

            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 2.3) / 2, -(DimMLLA_H.Value / 8) / 2))

            ' The arguments are the profile, the axis direction (0, 0, 1), a point on the axis and
            ' a sweep of 2π radians, one full turn. The quarter turn about Y then lays this axis
            ' along the X direction.
            oProjection3d = New Ingr.SP3D.Common.Middle.Revolution3d(New Ingr.SP3D.Common.Middle.LineString3d(profilePoints),
               New Ingr.SP3D.Common.Middle.Vector(0, 0, 1),
               New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55, 0),
               6.283185307179586, True)

            oProjection3d.Transform(finalVolume)
            SimplePhysical.Outputs("Offset2") = oProjection3d

            Dim DimOffset3Width As Boolean = True

            ' Offset3 is built on every run. The trapezoid sizes are H/8, H/1.6, H/8, H/1.6/1.5
            ' and 1.5H (0.0085725, 0.0428625, 0.0085725, 0.028575, 0.10287). It is turned a
            ' quarter about both Y and Z and placed at z = −H + OC_H = 0.09652 in the bolt-group
            ' frame.
            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, -DimMLLA_H.Value + DimMLLA_OC_H.Value)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 1.5707963267948966, 1.5707963267948966)
            finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

            finalVolume = movedBolt * finalVolume
            finalVolume = movedVolume * finalVolume
            oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            oProjection3d = oSDGeomHelper.CreateTrapezoid(OccurrenceConnection, DimMLLA_H.Value / 8, DimMLLA_H.Value / 1.6, DimMLLA_H.Value / 8, DimMLLA_H.Value / 1.6 / 1.5, DimMLLA_H.Value * 1.5, True)
            ' The extra matrix's 3×3 part has a single 1 in each row and column, arranged
            ' cyclically, with no translation. It only permutes the axes of the trapezoid as
            ' finalVolume places it, without scaling.
            oProjection3d.Transform(finalVolume * New Ingr.SP3D.Common.Middle.Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            '==========================================================================================================
            ' Assembly outputs are set exactly like this
            ' Use one name from the ICO and CreateConnectionPoint method to create connection points
            ' Add the box as <Body name="Offset3">
            '==========================================================================================================

            SimplePhysical.Outputs("Offset3") = oProjection3d

            'Other Side (Readjustment) Mirror image of above information
            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_H.Value / 12 * 3.5 + DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            ' movedBolt2 mirrors movedBolt: x = +0.3540125 at the same z, with a half-turn about
            ' Z. That turn makes entries 0 and 5 equal −1 while 10 stays 1. The copies of
            ' Bolt1–Bolt3 and Offset–Offset3 below therefore face the opposite way in X and Y.
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            movedBolt2 = GetTransformationMatrix(translationPOSVector, rotationVector)
            ' Bolt4 uses Bolt2's offset and sizes, Bolt5 uses Bolt1's and Bolt6 uses Bolt3's; each
            ' is composed with movedBolt2 instead of movedBolt.
            If DimMLLA_H.Value / 10 > 0 Then 'Bolt
                translationPOSVector = New Vector(0, 0, -DimMLLA_H.Value + DimMLLA_OC_H.Value + DimMLLA_H.Value / 10 - DimMLLA_OC_H.Value + DimMLLA_H.Value / 14)
                rotationVector = New Vector(0, 1.5707963267948966, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = movedBolt2 * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 10 / 2, DimMLLA_H.Value / 10)
                oProjection3d.Transform(finalVolume)
                SimplePhysical.Outputs("Bolt4") = oProjection3d
            End If

            If DimMLLA_H.Value / 14 > 0 Then 'Bolt
                translationPOSVector = New Vector(0, 0, -DimMLLA_H.Value + DimMLLA_OC_H.Value + DimMLLA_H.Value / 14 - DimMLLA_OC_H.Value)
                rotationVector = New Vector(0, 1.5707963267948966, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = movedBolt2 * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 14)
                oProjection3d.Transform(finalVolume)
                SimplePhysical.Outputs("Bolt5") = oProjection3d
            End If

            If DimMLLA_H.Value / 8 > 0 Then 'Bolt
                translationPOSVector = New Vector(DimMLLA_H.Value / 12 * 3.5, 0, -DimMLLA_H.Value + DimMLLA_OC_H.Value)
                rotationVector = New Vector(0, 1.5707963267948966, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = movedBolt2 * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                oProjection3d = oSDGeomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 12 / 2, DimMLLA_H.Value / 8)
                oProjection3d.Transform(finalVolume)
                SimplePhysical.Outputs("Bolt6") = oProjection3d
            End If

            'Offset2
            If DimMLLA_H.Value / 2 > 0 Then
                ' Offset4 repeats Offset's profile, sweep length and offsets, composed with
                ' movedBolt2.
                translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value / 8) / 2, 0, -(DimMLLA_H.Value / 8) / 2 - DimMLLA_H.Value + DimMLLA_OC_H.Value)
                rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

                finalVolume = movedBolt2 * finalVolume
                finalVolume = movedVolume * finalVolume

                oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Create create the profile and project it
                profilePoints = New Collection(Of Ingr.SP3D.Common.Middle.Position)()

                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 1.6) / 2, -(DimMLLA_H.Value / 8) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 1.6) / 2, -(DimMLLA_H.Value / 8) / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 1.6) / 2, DimMLLA_H.Value / 8 / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 1.6) / 2, DimMLLA_H.Value / 8 / 2, False))
                profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 1.6) / 2, -(DimMLLA_H.Value / 8) / 2, False))
                oProjection3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(profilePoints), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_H.Value / 2, True)

                oProjection3d.Transform(finalVolume)
                '==========================================================================================================
                ' Assembly outputs are set exactly like this
                ' Use one name from the ICO and CreateConnectionPoint method to create connection points
                ' Add the box as <Body name="Offset4">
                '==========================================================================================================

                SimplePhysical.Outputs("Offset4") = oProjection3d
            End If

            Dim DimMLLA_OuterBody2 As Boolean = True

            ' Offset5 repeats Offset2's ring. The Y shift still cancels the revolution centre's Y,
            ' so the ring's axis lands on y = 0 in the second group's frame.
            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, -((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55), -((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 1.5707963267948966, 0)
            finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

            finalVolume = movedBolt2 * finalVolume
            finalVolume = movedVolume * finalVolume
            oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

            profilePoints = New Collection(Of Ingr.SP3D.Common.Middle.Position)()
            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 2.3) / 2, -(DimMLLA_H.Value / 8) / 2))
            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 2.3) / 2, (DimMLLA_H.Value / 8) / 2))

            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 2.3) / 2, (DimMLLA_H.Value / 8) / 2))
            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 2.3) / 2, -(DimMLLA_H.Value / 8) / 2))

            profilePoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimMLLA_H.Value / 2.3) / 2, -(DimMLLA_H.Value / 8) / 2))

            oProjection3d = New Ingr.SP3D.Common.Middle.Revolution3d(New Ingr.SP3D.Common.Middle.LineString3d(profilePoints),
               New Ingr.SP3D.Common.Middle.Vector(0, 0, 1),
               New Ingr.SP3D.Common.Middle.Position(0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55, 0),
               6.283185307179586, True)

            oProjection3d.Transform(finalVolume)
            SimplePhysical.Outputs("Offset5") = oProjection3d

            Dim DimOffset6Width As Boolean = True

            ' Offset6 repeats Offset3, including the axis-permuting matrix, in the movedBolt2
            ' frame.
            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, -DimMLLA_H.Value + DimMLLA_OC_H.Value)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 1.5707963267948966, 1.5707963267948966)
            finalVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

            finalVolume = movedBolt2 * finalVolume
            finalVolume = movedVolume * finalVolume
            oSDGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            oProjection3d = oSDGeomHelper.CreateTrapezoid(OccurrenceConnection, DimMLLA_H.Value / 8, DimMLLA_H.Value / 1.6, DimMLLA_H.Value / 8, DimMLLA_H.Value / 1.6 / 1.5, DimMLLA_H.Value * 1.5, True)
            oProjection3d.Transform(finalVolume * New Ingr.SP3D.Common.Middle.Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            '==========================================================================================================
            ' Assembly outputs are set exactly like this
            ' Use one name from the ICO and CreateConnectionPoint method to create connection points
            ' Add the box as <Body name="Offset6">
            '==========================================================================================================

            SimplePhysical.Outputs("Offset6") = oProjection3d

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2 + DimMLLA_H.Value - DimMLLA_H.Value / 1.5 - DimMLLA_OC_H.Value)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(DimRotAngle.Value, 0, 0)
            rotation = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value / 12 * 3.5) - DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedBolt = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_H.Value / 12 * 3.5 + DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            movedBolt2 = GetTransformationMatrix(translationPOSVector, rotationVector)

            ''''''''''''''

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2 + DimMLLA_H.Value - DimMLLA_H.Value / 1.5 - DimMLLA_OC_H.Value)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(DimRotAngle.Value, 0, 0)
            rotation = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value / 12 * 3.5) - DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedBolt = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_H.Value / 12 * 3.5 + DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            movedBolt2 = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2 + DimMLLA_H.Value - DimMLLA_H.Value / 1.5 - DimMLLA_OC_H.Value)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(DimRotAngle.Value, 0, 0)
            rotation = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value / 12 * 3.5) - DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedBolt = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_H.Value / 12 * 3.5 + DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            movedBolt2 = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2 + DimMLLA_H.Value - DimMLLA_H.Value / 1.5 - DimMLLA_OC_H.Value)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(DimRotAngle.Value, 0, 0)
            rotation = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value / 12 * 3.5) - DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedBolt = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_H.Value / 12 * 3.5 + DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            movedBolt2 = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2 + DimMLLA_H.Value - DimMLLA_H.Value / 1.5 - DimMLLA_OC_H.Value)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedVolume = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(DimRotAngle.Value, 0, 0)
            rotation = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value / 12 * 3.5) - DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            movedBolt = GetTransformationMatrix(translationPOSVector, rotationVector)

            translationPOSVector = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_H.Value / 12 * 3.5 + DimMLLA_OC_B.Value / 2, 0, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 1.55 * 1.162)
            rotationVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            movedBolt2 = GetTransformationMatrix(translationPOSVector, rotationVector)

        Catch ex As Exception
            ' Throw with no operand rethrows the same exception object, keeping its stack trace
            ' from the failing geometry call.
            Throw
        End Try
    End Sub
    Public Overrides Sub EvaluateAssembly()
        Try
            ' CType throws InvalidCastException unless the occurrence is Equipment. This
            ' assignment must precede the port calls below, since they read _equipment's part
            ' number and matrix.
            _equipment = CType(Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            ' Each output follows the same rule. Nothing happens once the user has deleted it, and
            ' a missing output is created. An existing output is re-placed only while the user has
            ' not taken over its behaviour. CanDeleteIndependently then mirrors that user-control
            ' flag.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same create-or-re-evaluate rule as the datum point, so CablePort1 tracks changes to
            ' A, H and OC_H until the user takes control of it.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function CreateCablePort1() As BusinessObject
        ' Creates cable port number 1 against the equipment's part number. Placement then goes
        ' through EvaluateCablePort1, so creation and later updates share one placement rule.
        Dim oCablePort = New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = oCablePort
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cableport As Ingr.SP3D.Equipment.Middle.CablePort = CType(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)

        ' Point placement: the port is positioned by the location and normal set below.
        cableport.PortConstraint.PortPlacementType =
            Ingr.SP3D.Equipment.Middle.PortPlacementType.Point

        ' x = −A/2 = −0.359791, where Terminal4 is placed. z = −OC_H + H/3 + H/18 + H/3.6 reduces
        ' to 2H/3 − OC_H = −0.11938, the height movedVolume gives the symbol's origin. Multiplying
        ' onto the equipment matrix lets the port follow the placed equipment.
        Dim translation1 As New Vector(-DimMLLA_A.Value / 2, 0, -DimMLLA_OC_H.Value + (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2 + DimMLLA_H.Value / 1.8 / 2)
        Dim rotation1 As New Vector(0, 0, 0)
        Dim matrix As Matrix4X4 = _equipment.Matrix *
                            CType(GetTransformationMatrix(translation1, rotation1), Matrix4X4)

        ' Origin gives the location and XAxis the normal. With a zero local rotation, the normal
        ' follows the equipment's own X direction.
        cableport.Location = matrix.Origin
        cableport.NormalVector = matrix.XAxis
    End Sub

    Private Function CreateCablePort2() As BusinessObject
        ' Port number 2; otherwise built exactly like CablePort1.
        Dim oCablePort = New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        oCablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As BusinessObject = oCablePort
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim cableport As Ingr.SP3D.Equipment.Middle.CablePort = CType(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)

        cableport.PortConstraint.PortPlacementType =
            Ingr.SP3D.Equipment.Middle.PortPlacementType.Point

        ' CablePort2 uses the same height as CablePort1 but sits at x = +A/2 = 0.359791, where
        ' Terminal2 is placed. Its normal again follows the equipment's X direction.
        Dim translation1 As New Vector(DimMLLA_A.Value / 2, 0, -DimMLLA_OC_H.Value + (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2 + DimMLLA_H.Value / 1.8 / 2)
        Dim rotation1 As New Vector(0, 0, 0)
        Dim matrix As Matrix4X4 = _equipment.Matrix *
                            CType(GetTransformationMatrix(translation1, rotation1), Matrix4X4)

        cableport.Location = matrix.Origin
        cableport.NormalVector = matrix.XAxis
    End Sub

    Private Function CreateDatumPoint1() As BusinessObject
        ' Creates a datum shape named DatumPoint1 in the Route aspect, aligned with x and at zero
        ' offset. It is then positioned through EvaluateDatumPoint1, the same path used on later
        ' updates.
        Dim offset1 As New Position(0, 0, 0)
        Dim datumPointShape1 As Ingr.SP3D.Equipment.Middle.GenericShape =
            CreateDatumShape(
                "DatumPoint1",
                AspectID.Route,
                Ingr.SP3D.Equipment.Middle.Services.AxisDirection.x, offset1, False)

        Dim businessObject As BusinessObject = datumPointShape1
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPointShape As Ingr.SP3D.Equipment.Middle.GenericShape = CType(businessObject, Ingr.SP3D.Equipment.Middle.GenericShape)

        ' Places the datum shape at the parent's origin on every evaluation, so its position does
        ' not depend on any of the dimension inputs.
        Dim childPositionWithRespectToParent As New Position(0, 0, 0)
        SetChildPositonRelativeToParent(datumPointShape, childPositionWithRespectToParent)
    End Sub

    ''' <summary>
    ''' Returns ArcTan
    ''' </summary>
    ''' <param Name="d">value</param>
    ''' <returns>Atan value</returns>
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
