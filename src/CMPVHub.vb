' Builds the parametric 3D shape of a hub-like piece of equipment from eight numeric catalog
' inputs, and places a datum point and one cable port on the equipment occurrence.
' ConstructOutputs draws the solids into the Physical aspect. Each piece is a local shape (a
' helper primitive, an extruded profile or a revolved ring) moved into place by a matrix from
' GetTransformationMatrix. The pieces drawn after the trapezoids are also carried by a shared pose
' that shifts X by -DimThk*0.4 and turns by DimRotAngle about Y. EvaluateAssembly runs separately:
' it stores the occurrence in _equipment before the cable port code reads its part and matrix,
' then creates or refreshes the two assembly outputs unless the user has deleted or customized
' them. Option Strict Off lets the untyped return of GetTransformationMatrix be assigned to
' Matrix4X4 variables.
Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>An Equipment Symbol.</summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs, SymbolVersion("1.0.0.0")>
Public Class CMPVHub : Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Represents the piping port data.
    ''' </summary>
#Region "Definition of Piping Port info"
    ''' <summary>
    ''' Holds a flat, field-per-value copy of a PipePortDef. The values are copied once in the
    ''' constructor and nothing shown here refreshes them afterwards.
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
        ''' Copies values across one to one, with three exceptions. FlowDirection is converted to
        ''' Long, NPD is split into size and units, and FlangeProjection and SeatingDepth are filled
        ''' only for TerminationClass 5 and set to 0 otherwise.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            ' The raw FlangeProjectionOrSocketOffset is kept for every termination class, so it
            ' stays available even when FlangeProjection is forced to 0 below.
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            If pipePortDef.TerminationClass = 5 Then 'if TerminationClass is 5, then we know that the 11th index is SocketSeatingDepth
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                'else  Index11 is Connection offset and data in index-10 is not there
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            ' CLng stores the numeric value of FlowDirection, not the source type, so comparisons
            ' against it must use numbers.
            FlowDirection = CLng(pipePortDef.FlowDirection)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD keeps only the numeric size and NPDUnitType keeps the unit string, so the two
            ' fields must be read together to interpret the size.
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
#End Region

    ' Member variable to hold the equipment object and to separate the definition from other user-defined code
    Private _equipment As Equipment

#Region "Definition of Inputs"
    ''' <summary>The input that defines current catalog part.</summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary> "Definition of Input 'DimBoltDia'" </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.009652)>
    Public DimBoltDia As InputDouble
    ''' <summary> "Definition of Input 'DimBoltDist'" </summary>
    <InputDouble(3, "DimBoltDist", "Bolting Distance", 0.38735)>
    Public DimBoltDist As InputDouble
    ''' <summary> "Definition of Input 'DimL'" </summary>
    <InputDouble(4, "DimL", "LED Length", 0.321818)>
    Public DimL As InputDouble
    ''' <summary> "Definition of Input 'DimPortHOffset'" </summary>
    <InputDouble(5, "DimPortHOffset", "Port Horizontal Offset", 0.046736)>
    Public DimPortHOffset As InputDouble
    ''' <summary> "Definition of Input 'DimRotAngle'" </summary>
    <InputDouble(6, "DimRotAngle", "LED Rotation Angle", 0.0)>
    Public DimRotAngle As InputDouble
    ''' <summary> "Definition of Input 'DimThk'" </summary>
    <InputDouble(7, "DimThk", "LED Thickness", 0.253492)>
    Public DimThk As InputDouble
    ''' <summary> "Definition of Input 'DimW'" </summary>
    <InputDouble(8, "DimW", "LED Width", 0.325882)>
    Public DimW As InputDouble
    ''' <summary> "Definition of Input 'DimSocketDia'" </summary>
    <InputDouble(9, "DimSocketDia", "Port Socket Diameter", 0.0635)>
    Public DimSocketDia As InputDouble
    ''' <summary>
    ''' Builds a 4x4 placement from a translation and three Euler angles in radians. It first forms
    ''' a unit quaternion from the half angles, then expands it into the 3x3 rotation held in
    ''' elements 0-2, 4-6 and 8-10. No return type is declared, so it returns Object.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim sX As Double = Math.Sin(eulerAngles.X / 2.0)
        Dim sY As Double = Math.Sin(eulerAngles.Y / 2.0)
        Dim sZ As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim cX As Double = Math.Cos(eulerAngles.X / 2.0)
        Dim cY As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim cZ As Double = Math.Cos(eulerAngles.Z / 2.0)
        ' By these formulas, tmp6 is the scalar part of the quaternion and tmp3, tmp4 and tmp5 are
        ' its X, Y and Z parts. Example: angles (0, 0, pi/2) give sZ = cZ = 0.7071 and sX = sY =
        ' 0, so tmp3 = tmp4 = 0 and tmp5 = tmp6 = 0.7071.
        Dim tmp1 As Double = cY * cZ
        Dim tmp2 As Double = sY * sZ
        Dim tmp3 As Double = sX * tmp1 - cX * tmp2
        Dim tmp4 As Double = cX * sY * cZ + sX * cY * sZ 'x
        Dim tmp5 As Double = cX * cY * sZ - sX * sY * cZ 'y
        Dim tmp6 As Double = cX * tmp1 + sX * tmp2 'z
        Dim transMatrix As New Matrix4X4
        ' Elements 0-2 hold the image of the local X axis, 4-6 that of Y and 8-10 that of Z;
        ' element 1 is 2(xy + wz), the standard R10 term. In the pi/2-about-Z example, element 0 =
        ' 0.5 - 0.5 = 0, element 1 = 2 * 0.7071 * 0.7071 = 1, element 4 = -1 and element 10 = 1,
        ' so local X maps onto +Y and local Y onto -X.
        transMatrix.SetIndexValue(0, tmp6 * tmp6 + tmp3 * tmp3 - tmp4 * tmp4 - tmp5 * tmp5)
        transMatrix.SetIndexValue(1, 2 * tmp3 * tmp4 + 2 * tmp6 * tmp5)
        transMatrix.SetIndexValue(2, 2 * tmp3 * tmp5 - 2 * tmp6 * tmp4)
        ' Elements 3, 7 and 11 stay 0 and element 15 is 1, so the matrix is affine, with no
        ' perspective part.
        transMatrix.SetIndexValue(3, 0)
        transMatrix.SetIndexValue(4, 2 * tmp3 * tmp4 - 2 * tmp6 * tmp5)
        transMatrix.SetIndexValue(5, tmp6 * tmp6 - tmp3 * tmp3 + tmp4 * tmp4 - tmp5 * tmp5)
        transMatrix.SetIndexValue(6, 2 * tmp4 * tmp5 + 2 * tmp6 * tmp3)
        transMatrix.SetIndexValue(7, 0)
        transMatrix.SetIndexValue(8, 2 * tmp3 * tmp5 + 2 * tmp6 * tmp4)
        transMatrix.SetIndexValue(9, 2 * tmp4 * tmp5 - 2 * tmp6 * tmp3)
        transMatrix.SetIndexValue(10, tmp6 * tmp6 - tmp3 * tmp3 - tmp4 * tmp4 + tmp5 * tmp5)
        transMatrix.SetIndexValue(11, 0)
        ' The translation goes in elements 12-14 and is applied after the rotation, so it is not
        ' turned by the angles passed in the same call; it only turns when the matrix is later
        ' composed with another one.
        transMatrix.SetIndexValue(12, translation.X)
        transMatrix.SetIndexValue(13, translation.Y)
        transMatrix.SetIndexValue(14, translation.Z)
        transMatrix.SetIndexValue(15, 1)
        Return transMatrix
    End Function
#End Region

#Region "Definition of Outputs"
    ''' <summary>Defines the datum point output.</summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Editable)>
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>Defines the cable port output.</summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)>
    Public CablePort1 As AssemblyOutput
#End Region

#Region "Definition of Aspects"
    ''' <summary>Defines the aspect.</summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
#End Region
    ''' <summary>Defines construction of the symbol (add outputs and add catalog aspects).</summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' One helper serves all primitives. Each piece below resets its active matrix before
            ' creating geometry, so its placement comes from the explicit Transform call that
            ' follows rather than from a matrix left by an earlier piece.
            Dim symbolGeometryHelper As New SymbolGeometryHelper
            'Parametric Transform
            Dim partTransform As Matrix4X4 = New Matrix4X4
            Dim transform As Matrix4X4 = New Matrix4X4
            Dim rotMatrix As Matrix4X4 = New Matrix4X4
            Dim oTargetPos As Vector = New Vector(0, 0, 0)
            Dim oTargetOri As Vector = New Vector(0, 0, 0)
            ' Zero translation and zero angles give sin = 0 and cos = 1 throughout, so tmp6 = 1
            ' and the other parts are 0. rotMatrix is therefore the identity, and rotMatrix *
            ' transform in the first pieces equals that piece's own transform.
            rotMatrix = GetTransformationMatrix(oTargetPos, oTargetOri)
            'RH Chamfer
            If (DimL.Value * 0.225) > 0 Then
                ' Each piece is emitted only when its driving length is positive; with DimL at 0
                ' or below, HubBox1 and HubBox2 are not added at all. The box sits at Y =
                ' DimL*0.85/2, nudged a quarter of DimThk*0.0625 toward -X, which with the
                ' defaults is (-0.0039608, 0.1367727, 0).
                oTargetPos = New Vector(-DimThk.Value * 0.0625 / 4, DimL.Value * 0.85 / 2, 0)
                ' A quarter turn about Z maps the profile's sweep direction, local X, onto +Y, so
                ' the box runs outward along Y from its placement point.
                oTargetOri = New Vector(0, 0, Math.PI / 2)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = rotMatrix * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim oPntColl As Collection(Of Position) = New Collection(Of Position)
                ' Closed rectangle in the local YZ plane (X = 0), with the first point repeated to
                ' close it. It is DimThk*0.0625/2 across Y and DimW*0.2 across Z, centred on the
                ' origin; the default half sizes are 0.0039608 and 0.0325882.
                oPntColl.Add(New Position(0, -(DimThk.Value * 0.0625 / 2) / 2, -(DimW.Value * 0.2) / 2, False))
                oPntColl.Add(New Position(0, (DimThk.Value * 0.0625 / 2) / 2, -(DimW.Value * 0.2) / 2, False))
                oPntColl.Add(New Position(0, (DimThk.Value * 0.0625 / 2) / 2, (DimW.Value * 0.2) / 2, False))
                oPntColl.Add(New Position(0, -(DimThk.Value * 0.0625 / 2) / 2, (DimW.Value * 0.2) / 2, False))
                oPntColl.Add(New Position(0, -(DimThk.Value * 0.0625 / 2) / 2, -(DimW.Value * 0.2) / 2, False))
                ' The rectangle is swept DimL*0.225 along local +X, which is 0.0724091 with the
                ' defaults, giving a solid box before it is placed.
                Dim objGeometry As Geometry3d = New Projection3d(New LineString3d(oPntColl), New Vector(1, 0, 0), DimL.Value * 0.225, True)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("HubBox1") = objGeometry
            End If
            'LH Chamfer
            If (DimL.Value * 0.225) > 0 Then
                ' Mirror of HubBox1 at Y = -DimL*0.85/2.
                oTargetPos = New Vector(-DimThk.Value * 0.0625 / 4, -DimL.Value * 0.85 / 2, 0)
                ' With (0, -pi, pi/2) the quaternion is w = 0, x = 0.7071, y = -0.7071, z = 0, so
                ' element 1 = 2xy = -1 and local X maps onto -Y; this box therefore runs toward
                ' -Y, away from the centre.
                oTargetOri = New Vector(0, -Math.PI, Math.PI / 2)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = rotMatrix * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim oPntColl As Collection(Of Position) = New Collection(Of Position)
                oPntColl.Add(New Position(0, -(DimThk.Value * 0.0625 / 2) / 2, -(DimW.Value * 0.2) / 2, False))
                oPntColl.Add(New Position(0, (DimThk.Value * 0.0625 / 2) / 2, -(DimW.Value * 0.2) / 2, False))
                oPntColl.Add(New Position(0, (DimThk.Value * 0.0625 / 2) / 2, (DimW.Value * 0.2) / 2, False))
                oPntColl.Add(New Position(0, -(DimThk.Value * 0.0625 / 2) / 2, (DimW.Value * 0.2) / 2, False))
                oPntColl.Add(New Position(0, -(DimThk.Value * 0.0625 / 2) / 2, -(DimW.Value * 0.2) / 2, False))
                Dim objGeometry As Geometry3d = New Projection3d(New LineString3d(oPntColl), New Vector(1, 0, 0), DimL.Value * 0.225, True)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("HubBox2") = objGeometry
            End If
            'Bolt1
            If (DimThk.Value * 0.0625 / 2) > 0 Then
                ' The bolt cylinders sit at Y = ±DimBoltDist/2 (±0.193675 with the defaults). The
                ' half turn about Y reverses the cylinder's local X and Z directions.
                oTargetPos = New Vector(0, -DimBoltDist.Value / 2, 0)
                oTargetOri = New Vector(0, -Math.PI, 0)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = rotMatrix * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim objGeometry As Geometry3d
                ' Takes half of DimBoltDia (0.004826 with the defaults) and the same length the
                ' guard tests, DimThk*0.0625/2 = 0.0079216.
                objGeometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimThk.Value * 0.0625 / 2)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("HubCylinder1") = objGeometry
            End If
            'Bolt2
            If (DimThk.Value * 0.0625 / 2) > 0 Then
                oTargetPos = New Vector(0, DimBoltDist.Value / 2, 0)
                oTargetOri = New Vector(0, -Math.PI, 0)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = rotMatrix * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim objGeometry As Geometry3d
                objGeometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimThk.Value * 0.0625 / 2)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("HubCylinder2") = objGeometry
            End If
            'RH Cylinder
            If (DimThk.Value * 0.0625) > 0 Then
                ' These larger cylinders sit at X = -DimThk*0.4 (-0.1013968 with the defaults),
                ' the same X shift later used by transAngleOnly, and at Y = ±DimL*0.85/2.
                oTargetPos = New Vector(-DimThk.Value * 0.4, DimL.Value * 0.85 / 2, 0)
                oTargetOri = New Vector(0, 0, Math.PI / 2)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = rotMatrix * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim objGeometry As Geometry3d
                ' Takes half of DimW*0.25 and length DimThk*0.0625, the value checked by the guard
                ' above.
                objGeometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimW.Value * 0.25 / 2, DimThk.Value * 0.0625)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("HubCylinder3") = objGeometry
            End If
            'LH Cylinder
            If (DimThk.Value * 0.0625) > 0 Then
                oTargetPos = New Vector(-DimThk.Value * 0.4, -DimL.Value * 0.85 / 2, 0)
                ' A negative quarter turn about Z gives element 1 = 2wz = -1, so local X maps onto
                ' -Y, mirroring HubCylinder3.
                oTargetOri = New Vector(0, 0, -Math.PI / 2)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = rotMatrix * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim objGeometry As Geometry3d
                objGeometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimW.Value * 0.25 / 2, DimThk.Value * 0.0625)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("HubCylinder4") = objGeometry
            End If
            'RH Trapezoid
            Dim bMirror As Boolean = True
            ' The four trapezoid prisms are always built, with no positive-size guard. This one
            ' sits just beyond the right-hand end at Y = DimThk*0.0625/2 + DimL*0.85/2, which is
            ' 0.1446943 with the defaults.
            oTargetPos = New Vector(0, DimThk.Value * 0.0625 / 2 + DimL.Value * 0.85 / 2, 0)
            oTargetOri = New Vector(0, -Math.PI, 0)
            transform = GetTransformationMatrix(oTargetPos, oTargetOri)
            transform = rotMatrix * transform
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            Dim oGeometry2 As Geometry3d
            ' The two prisms on each side share the width DimW*0.15. This one is given DimW*0.2
            ' and DimW*0.15, its companion DimW*0.15 and DimW*0.25, and both take DimThk*0.2 as
            ' the last size.
            oGeometry2 = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimThk.Value * 0.0625, DimW.Value * 0.2, _
                                                          DimThk.Value * 0.0625, DimW.Value * 0.15, DimThk.Value * 0.2, bMirror)
            ' The constant matrix has rows (0,1,0), (0,0,1) and (1,0,0) plus the affine row. It is
            ' a pure axis permutation with no scaling, combined with the placement to reorient the
            ' helper's trapezoid axes.
            oGeometry2.Transform(transform * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HubTruncatedRectangularPrism1") = oGeometry2
            'RH Trapezoid1
            Dim bMirror1 As Boolean = True
            ' Companion prism at the same Y, set back DimThk*0.2 toward -X (-0.0506984 with the
            ' defaults). That offset equals the last size passed to both prisms.
            oTargetPos = New Vector(-DimThk.Value * 0.2, DimThk.Value * 0.0625 / 2 + DimL.Value * 0.85 / 2, 0)
            oTargetOri = New Vector(0, -Math.PI, 0)
            transform = GetTransformationMatrix(oTargetPos, oTargetOri)
            transform = rotMatrix * transform
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            Dim oGeometry2_1 As Geometry3d
            oGeometry2_1 = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimThk.Value * 0.0625, DimW.Value * 0.15, _
                                                          DimThk.Value * 0.0625, DimW.Value * 0.25, DimThk.Value * 0.2, bMirror)
            oGeometry2_1.Transform(transform * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HubTruncatedRectangularPrism2") = oGeometry2_1
            'LH Trapezoid
            Dim bMirror2 As Boolean = True
            ' Left-hand counterpart with the same sizes and rotation as the first right-hand
            ' prism; only the Y offset is negated.
            oTargetPos = New Vector(0, -DimThk.Value * 0.0625 / 2 - DimL.Value * 0.85 / 2, 0)
            oTargetOri = New Vector(0, -Math.PI, 0)
            transform = GetTransformationMatrix(oTargetPos, oTargetOri)
            transform = rotMatrix * transform
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            Dim oGeometry3 As Geometry3d
            oGeometry3 = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimThk.Value * 0.0625, DimW.Value * 0.2, _
                                                          DimThk.Value * 0.0625, DimW.Value * 0.15, DimThk.Value * 0.2, bMirror)
            oGeometry3.Transform(transform * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HubTruncatedRectangularPrism3") = oGeometry3
            'LH Trapezoid1
            Dim bMirror3 As Boolean = True
            ' Left-hand companion mirroring the second right-hand prism at negative Y.
            oTargetPos = New Vector(-DimThk.Value * 0.2, -DimThk.Value * 0.0625 / 2 - DimL.Value * 0.85 / 2, 0)
            oTargetOri = New Vector(0, -Math.PI, 0)
            transform = GetTransformationMatrix(oTargetPos, oTargetOri)
            transform = rotMatrix * transform
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            Dim oGeometry3_1 As Geometry3d
            oGeometry3_1 = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimThk.Value * 0.0625, DimW.Value * 0.15, _
                                                          DimThk.Value * 0.0625, DimW.Value * 0.25, DimThk.Value * 0.2, bMirror)
            oGeometry3_1.Transform(transform * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HubTruncatedRectangularPrism4") = oGeometry3_1
            'Translation to Rotate about Z
            oTargetPos = New Vector(-DimThk.Value * 0.4, 0, 0)
            ' DimRotAngle is used directly in sin and cos, so it is in radians. With the default
            ' angle of 0 the rotation part is the identity and only the X shift of -0.1013968
            ' remains.
            oTargetOri = New Vector(0, DimRotAngle.Value, 0)
            ' Shared pose for the remaining solids and the port socket. EvaluateCablePort1
            ' rebuilds the same pose, so the port turns together with these pieces.
            Dim transAngleOnly As Matrix4X4 = GetTransformationMatrix(oTargetPos, oTargetOri)
            'RH Cylinder
            If (DimL.Value * 0.15 / 2) > 0 Then
                ' Cylinder1 and Cylinder2 mark the two ends at Y = ±DimL*0.85/2 in the rotated
                ' frame.
                oTargetPos = New Vector(0, DimL.Value * 0.85 / 2, 0)
                oTargetOri = New Vector(0, 0, Math.PI / 2)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                ' Pre-multiplying by transAngleOnly makes this piece turn with DimRotAngle. The
                ' Hub pieces above used the identity rotMatrix and so do not turn with it.
                transform = transAngleOnly * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim objGeometry As Geometry3d
                ' Takes half of DimW*0.15 and length DimL*0.15/2 (0.0241364 with the defaults);
                ' the length is also the value the guard checks.
                objGeometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimW.Value * 0.15 / 2, DimL.Value * 0.15 / 2)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("Cylinder1") = objGeometry
            End If
            'LH Cylinder
            If (DimL.Value * 0.15 / 2) > 0 Then
                oTargetPos = New Vector(0, -DimL.Value * 0.85 / 2, 0)
                ' (0, -pi, pi/2) maps local X onto -Y, as for HubBox2, so this cylinder extends
                ' outward from the left end.
                oTargetOri = New Vector(0, -Math.PI, Math.PI / 2)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = transAngleOnly * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim objGeometry As Geometry3d
                objGeometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimW.Value * 0.15 / 2, DimL.Value * 0.15 / 2)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("Cylinder2") = objGeometry
            End If
            'RH Extruded - 1
            If (DimL.Value * 0.85) > 0 Then
                ' Starts at Y = -DimL*0.85/2 and, with local X turned onto +Y, sweeps DimL*0.85 to
                ' end at +DimL*0.85/2. It spans the same Y range as Cylinder1 and Cylinder2 (about
                ' ±0.1367727 with the defaults) and is lifted DimW*0.2 in Z before transAngleOnly
                ' applies.
                oTargetPos = New Vector(DimThk.Value * 0.2, -DimL.Value * 0.85 / 2, DimW.Value * 0.2)
                oTargetOri = New Vector(0, 0, Math.PI / 2)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = transAngleOnly * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim oPntColl As Collection(Of Position) = New Collection(Of Position)
                ' Five-sided closed profile in local Y/Z, scaled by DimThk and DimW. Its edge from
                ' (DimThk*0.5, DimW*0.15) to (DimThk*0.0625, DimW*0.15) is shared with
                ' ExtrudedSolid2, and its vertex (DimThk*0.35, -DimW*0.375) with ExtrudedSolid3,
                ' so scaling either input keeps the three sections meeting.
                oPntColl.Add(New Position(0, 0, -DimW.Value * 0.3125))
                oPntColl.Add(New Position(0, DimThk.Value * 0.35, -DimW.Value * 0.375))
                oPntColl.Add(New Position(0, DimThk.Value * 0.5, DimW.Value * 0.15))
                oPntColl.Add(New Position(0, DimThk.Value * 0.0625, DimW.Value * 0.15))
                oPntColl.Add(New Position(0, 0, DimW.Value * 0.0625))
                oPntColl.Add(New Position(0, 0, -DimW.Value * 0.3125))
                ' Swept along local X by the same DimL*0.85 that the guard tests, 0.2735453 with
                ' the defaults.
                Dim objGeometry As Geometry3d = New Projection3d(New LineString3d(oPntColl), New Vector(1, 0, 0), DimL.Value * 0.85, True)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("ExtrudedSolid1") = objGeometry
            End If
            'RH Extruded - 2
            If (DimL.Value * 0.85) > 0 Then
                ' Same placement as ExtrudedSolid1, so both sections sweep over the same Y range.
                oTargetPos = New Vector(DimThk.Value * 0.2, -DimL.Value * 0.85 / 2, DimW.Value * 0.2)
                oTargetOri = New Vector(0, 0, Math.PI / 2)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = transAngleOnly * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim oPntColl As Collection(Of Position) = New Collection(Of Position)
                ' Four-sided closed profile that starts and ends at (DimThk*0.0625, DimW*0.15),
                ' reaching out to (DimThk*0.9375, DimW*0.5).
                oPntColl.Add(New Position(0, DimThk.Value * 0.0625, DimW.Value * 0.15))
                oPntColl.Add(New Position(0, DimThk.Value * 0.5, DimW.Value * 0.15))
                oPntColl.Add(New Position(0, DimThk.Value * 0.9375, DimW.Value * 0.5))
                oPntColl.Add(New Position(0, DimThk.Value * 0.6875, DimW.Value * 0.475))
                oPntColl.Add(New Position(0, DimThk.Value * 0.0625, DimW.Value * 0.15))
                Dim objGeometry As Geometry3d = New Projection3d(New LineString3d(oPntColl), New Vector(1, 0, 0), DimL.Value * 0.85, True)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("ExtrudedSolid2") = objGeometry
            End If
            'RH Extruded - 3
            If (DimL.Value * 0.2) > 0 Then
                ' A shorter piece: it starts at Y = -DimL*0.2/2 and sweeps DimL*0.2, so it is
                ' centred on Y = 0 (±0.0321818 with the defaults).
                oTargetPos = New Vector(DimThk.Value * 0.2, -DimL.Value * 0.2 / 2, DimW.Value * 0.2)
                oTargetOri = New Vector(0, 0, Math.PI / 2)
                transform = GetTransformationMatrix(oTargetPos, oTargetOri)
                transform = transAngleOnly * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim oPntColl As Collection(Of Position) = New Collection(Of Position)
                ' Small four-sided closed profile near Z = -DimW*0.5, starting and ending at
                ' (DimThk*0.28125, -DimW*0.495).
                oPntColl.Add(New Position(0, DimThk.Value * 0.28125, -DimW.Value * 0.495))
                oPntColl.Add(New Position(0, DimThk.Value * 0.3125, -DimW.Value * 0.5))
                oPntColl.Add(New Position(0, DimThk.Value * 0.35, -DimW.Value * 0.375))
                oPntColl.Add(New Position(0, DimThk.Value * 0.31875, -DimW.Value * 0.37))

                oPntColl.Add(New Position(0, DimThk.Value * 0.28125, -DimW.Value * 0.495))
                Dim objGeometry As Geometry3d = New Projection3d(New LineString3d(oPntColl), New Vector(1, 0, 0), DimL.Value * 0.2, True)
                objGeometry.Transform(transform)
                SimplePhysical.Outputs("ExtrudedSolid3") = objGeometry
            End If
            'Port socket
            bMirror = True
            ' The revolution axis passes through local Y = 0.0025 + DimSocketDia/2. Subtracting
            ' that here puts the axis at Y = DimPortHOffset, since the turn about Y leaves Y
            ' unchanged. With defaults: 0.046736 - 0.03425 = 0.012486. Z = DimW*0.285 matches the
            ' cable port in EvaluateCablePort1, which sits on the ring's face at X = DimThk*0.1.
            oTargetPos = New Vector(DimThk.Value * 0.2 - DimThk.Value * 0.1 * 0.5, DimPortHOffset.Value - (0.0025 + DimSocketDia.Value * 0.5), 0.085 * DimW.Value + DimW.Value * 0.2)
            oTargetOri = New Vector(0, Math.PI / 2, 0)
            transform = GetTransformationMatrix(oTargetPos, oTargetOri)
            transform = transAngleOnly * transform
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            Dim obRevPoints As Collection(Of Position) = New Collection(Of Position)
            ' Closed rectangle 0.005 wide in local Y (±0.0025, a fixed size that no input scales)
            ' and DimThk*0.1 tall in local Z.
            obRevPoints.Add(New Position(0, -0.0025, -(DimThk.Value * 0.1) / 2))
            obRevPoints.Add(New Position(0, -0.0025, (DimThk.Value * 0.1) / 2))
            obRevPoints.Add(New Position(0, 0.0025, (DimThk.Value * 0.1) / 2))
            obRevPoints.Add(New Position(0, 0.0025, -(DimThk.Value * 0.1) / 2))
            obRevPoints.Add(New Position(0, -0.0025, -(DimThk.Value * 0.1) / 2))
            ' A full 2*pi revolution about a Z-parallel axis through Y = 0.0025 + DimSocketDia/2
            ' sweeps the profile between radius DimSocketDia/2 and DimSocketDia/2 + 0.005. With
            ' the default DimSocketDia this gives a ring of inner radius 0.03175 and outer radius
            ' 0.03675.
            Dim obRev As Geometry3d = New Revolution3d(New LineString3d(obRevPoints), New Vector(0, 0, 1), New Position(0, 0.0025 + DimSocketDia.Value * 0.5, 0), 2 * Math.PI, True)
            obRev.Transform(transform)
            SimplePhysical.Outputs("PortSocket") = obRev


            'Reset the origin to compute bolt locations and ports
            oTargetPos = New Vector(0, 0, 0)
            oTargetOri = New Vector(0, 0, 0)
            rotMatrix = GetTransformationMatrix(oTargetPos, oTargetOri)

            'Bolt1
            oTargetPos = New Vector(-DimThk.Value * 0.4, 0, 0)
            oTargetOri = New Vector(0, DimRotAngle.Value, 0)
            ' Same pose as transAngleOnly: a shift of -DimThk*0.4 in X and a turn of DimRotAngle
            ' about Y.
            Dim objTransBolt1 As Matrix4X4 = GetTransformationMatrix(oTargetPos, oTargetOri)

            'LED Port 1
            oTargetPos = New Vector(0, 0, 0)
            oTargetOri = New Vector(0, 0, 0)
            rotMatrix = GetTransformationMatrix(oTargetPos, oTargetOri)

            oTargetPos = New Vector(-DimThk.Value * 0.4, 0, 0)
            oTargetOri = New Vector(0, DimRotAngle.Value, 0)
            Dim tRotPort1 As Matrix4X4 = GetTransformationMatrix(oTargetPos, oTargetOri)

            'LED Port 2
            oTargetPos = New Vector(0, 0, 0)
            oTargetOri = New Vector(0, 0, 0)
            rotMatrix = GetTransformationMatrix(oTargetPos, oTargetOri)

            oTargetPos = New Vector(-DimThk.Value * 0.4, 0, 0)
            oTargetOri = New Vector(0, DimRotAngle.Value, 0)
            Dim tRotPort2 As Matrix4X4 = GetTransformationMatrix(oTargetPos, oTargetOri)

            'LED Port 3
            oTargetPos = New Vector(0, 0, 0)
            oTargetOri = New Vector(0, 0, 0)
            rotMatrix = GetTransformationMatrix(oTargetPos, oTargetOri)

            oTargetPos = New Vector(-DimThk.Value * 0.4, 0, 0)
            oTargetOri = New Vector(0, DimRotAngle.Value, 0)
            Dim tRotPort3 As Matrix4X4 = GetTransformationMatrix(oTargetPos, oTargetOri)

            'LED Port 4
            oTargetPos = New Vector(0, 0, 0)
            oTargetOri = New Vector(0, 0, 0)
            rotMatrix = GetTransformationMatrix(oTargetPos, oTargetOri)

            oTargetPos = New Vector(-DimThk.Value * 0.4, 0, 0)
            oTargetOri = New Vector(0, DimRotAngle.Value, 0)
            Dim tRotPort4 As Matrix4X4 = GetTransformationMatrix(oTargetPos, oTargetOri)

        Catch ex As Exception
            ' Throw with no argument rethrows the caught exception with its original stack trace,
            ' so any failure reaches the caller unchanged.
            Throw
        End Try
    End Sub
#Region "Definition of equipment ports"
    ''' <summary>Evaluates the assembly.</summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Stored first because CreateCablePort1 and EvaluateCablePort1 read _equipment.Part
            ' and _equipment.Matrix. The CType cast throws if the occurrence is not Equipment.
            Me._equipment = CType(Occurrence, Equipment)

            ' Evaluates outputs BEGIN
            ' Evaluates DatumPoint1
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' Each output has three cases. It is skipped when the user has deleted it, created
                ' when absent, and otherwise recomputed only if the user has not taken control of
                ' its behaviour, so a customized output is left as the user set it.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then ' Evaluates only if not customized  
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Reset on every evaluation, so independent deletion is allowed only while the
                ' output is user-controlled.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Evaluates CablePort1
            If Not CablePort1.HasBeenDeletedByUser Then
                ' Same three-case handling as DatumPoint1, applied to the cable port.
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then ' Evaluates only if not customized  
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Evaluates custom properties
            EvaluateWeightCG(Occurrence)
            ' Evaluates outputs END
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "Creates, evaluates and retrieves DatumPoint1."
    ''' <summary>Creates outputs named DatumPoint1.</summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim oPointPos As New Position(0.0, 0.0, 0.0)
        ' Datum shape named DatumPoint1 at the symbol origin with no axis direction. It is
        ' evaluated right away, so a new point gets the same placement as a refreshed one.
        Dim oDatumPoint As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Datum, AxisDirection.Undefined, oPointPos)
        Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = oDatumPoint
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>Evaluates DatumPoint1.</summary>
    ''' <param name="businessObject">DatumPoint1.</param>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim oDatumPoint As GenericShape = CType(businessObject, GenericShape)

        Dim oPointPos As New Position(0.0, 0.0, 0.0)
        ' Always places the point at (0, 0, 0) relative to its parent, so no input change moves
        ' it.
        SetChildPositonRelativeToParent(oDatumPoint, oPointPos)
    End Sub
#End Region

#Region "Creates, evaluates and retrieves Mounting Port 1  Physical Arrangement Port."
    ''' <summary>Creates outputs named CablePort1.</summary>
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        ' Port index 1 on the equipment, tied to the part number of the occurrence's catalog part.
        ' This needs _equipment set, which EvaluateAssembly does before any output is handled.
        Dim cablePort As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment)

        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = cablePort
        ' Evaluated right after creation, so a new port gets the same location and normal as on
        ' later refreshes.
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>Evaluates the Port.</summary>
    ''' <param name="businessObject">The input object.</param>
    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort = CType(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)
        ' Sets the placement type to be X and Y input driven.
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.XYInputDriven

        ' Rebuilds the transAngleOnly pose from ConstructOutputs, so the port turns with
        ' DimRotAngle together with the port socket ring.
        Dim transAngleOnly As New Matrix4X4
        Dim oTargetPos As New Vector(-DimThk.Value * 0.4, 0, 0)
        Dim oTargetOri As New Vector(0, DimRotAngle.Value, 0)
        transAngleOnly = GetTransformationMatrix(oTargetPos, oTargetOri)

        ' The below code expects the input position and orientation are expressed RELATIVE to the equipment origin and rotation matrix.  
        ' Therefore, the equipment matrix is pre-multiplied to the transformation matrix.
        Dim oPortPos As New Vector(DimThk.Value * 0.1, DimPortHOffset.Value, 0.085 * DimW.Value + DimW.Value * 0.2)
        ' A zero local orientation leaves the port normal along the X axis of the rotated pose.
        Dim oPortOri As New Vector(0, 0, 0)

        ' Applies the equipment matrix, then the shared pose, then the local port offset. With
        ' DimRotAngle = 0 and the defaults, the offset (0.0253492, 0.046736, 0.0928764) plus the X
        ' shift of -0.1013968 gives (-0.0760476, 0.046736, 0.0928764) before the equipment matrix
        ' moves it into the model.
        Dim oPortMatrix As Matrix4X4 = _equipment.Matrix * transAngleOnly * CType(GetTransformationMatrix(oPortPos, oPortOri), Matrix4X4)

        ' Only the origin and the X axis of the combined matrix are used. Its Y and Z axes are
        ' dropped, so a roll about the normal has no effect on the port.
        cablePort.Location = oPortMatrix.Origin
        cablePort.NormalVector = oPortMatrix.XAxis
    End Sub
#End Region

    ''' <summary>
    ''' Returns the arctangent of d in radians, between -pi/2 and pi/2. Because it takes a single
    ''' ratio, it cannot tell opposite quadrants apart.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Dim f As Double
        f = System.Math.Atan(d)
        Return f
    End Function

#End Region
#Region "WeightCG implementation"
    ''' <summary>
    ''' Called at the end of EvaluateAssembly, after both outputs are handled, through the
    ''' ICustomWeightCG interface member it implements.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub
#End Region
End Class
