' Builds a parametric equipment symbol from eight length inputs, given in meters. The inputs size
' a body made of stacked boxes, tapered prisms and a conduit cylinder, plus four bolt-and-mount
' groups and a switch box with a cylinder. ConstructOutputs builds each solid in a local frame and
' places it with a 4×4 matrix. GetTransformationMatrix produces that matrix from a translation and
' X/Y/Z angles, and it is then composed with a group matrix and stored by name in the Physical
' aspect. EvaluateAssembly first caches the occurrence as Equipment and then creates or
' re-evaluates the datum point and two cable ports, which read that cached object, so the order
' matters. The cable ports reuse the conduit's translation and angles, so ports and conduit stay
' aligned when DimE or DimF change.
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The class attributes mark the symbol as having variable outputs, set its cache option to
''' enumeration value 4 and set its symbol version. Geometry comes from ConstructOutputs and
''' assembly outputs from EvaluateAssembly, and the class also implements the custom weight/CG
''' interface.
''' </summary>
<VariableOutputs> _
<CacheOption(CType(4, CacheOptionType))> _
<SymbolVersion("1.0.0.0")> Public Class EID_AB
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the occurrence cast to Equipment. It is assigned at the start of EvaluateAssembly and
    ''' read by the cable port create and evaluate methods for the part number and placement matrix.
    ''' ConstructOutputs never reads it, so it can still be Nothing while geometry is built.
    ''' </summary>
    Private _equipment As Equipment

    #Region "Input Definitions"

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' DEFINITION OF INPUTS.  INPUTS ARE INTERPRETED IN METERS UNLESS
' OTHERWISE SPECIFIED IN THE InputDouble ATTRIBUTE.
'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    
    ''' <summary>
    ''' DimA sets the body's run along negative local X, with pieces laid at fractions of it such as
    ''' 0.15A, 0.6A, 0.75A and 0.85A. It is also the guard for most body, bolt and switch pieces: a
    ''' non-positive A drops them, since every guard factor is positive. Default 0.24511 m.
    ''' </summary>
    <InputDouble(2, "DimA", "A", 0.24511)> _
    Public DimA As InputDouble
    
    ''' <summary>
    ''' DimB is the Y spacing of the bolt groups. Groups 2 and 4 are offset by B from groups 1 and
    ''' 3, each bolt sits at y = -B/2 inside its group, and the switch group is shifted by B/3.
    ''' </summary>
    <InputDouble(3, "DimB", "B", 0.127)> _
    Public DimB As InputDouble
    
    ''' <summary>
    ''' DimBoltDia gives the bolt radius BoltDia/2. The mount cylinders and mount boxes use three
    ''' times it, so the default 0.011176 m gives a mount radius of 0.016764 m and a mount box width
    ''' of 0.033528 m.
    ''' </summary>
    <InputDouble(4, "DimBoltDia", "Mounting Holes", 0.011176)> _
    Public DimBoltDia As InputDouble
    
    ''' <summary>
    ''' DimC is the full Y extent of BodyBox2. BodyBox1 uses 0.8C, the side blocks 0.1C and the
    ''' switch box length 0.4C, and a non-positive C drops only the switch box.
    ''' </summary>
    <InputDouble(5, "DimC", "C", 0.265938)> _
    Public DimC As InputDouble
    
    ''' <summary>
    ''' DimConDia sets the radius (ConDia/2) of the conduit and switch cylinders and the thickness
    ''' of the switch box; the default 0.0254 m gives a radius of 0.0127 m.
    ''' </summary>
    <InputDouble(6, "DimConDia", "Control Conduit Diameter", 0.0254)> _
    Public DimConDia As InputDouble
    
    ''' <summary>
    ''' DimD places each bolt at z = D/2 in its group and sets the mount box projection depth to
    ''' 0.2D. A non-positive D drops all four mount boxes but none of the bolts.
    ''' </summary>
    <InputDouble(7, "DimD", "D", 0.282702)> _
    Public DimD As InputDouble
    
    ''' <summary>
    ''' DimE is the body's Z extent and also sets the cable port spacing. The ports sit at z =
    ''' ±0.825E/2, which is ±0.130654 m for the default 0.316738 m, and the conduit length 0.825E
    ''' equals that gap.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.316738)> _
    Public DimE As InputDouble
    
    ''' <summary>
    ''' DimF is the X offset (-F) shared by the conduit cylinder and both cable ports, so changing
    ''' it moves all three together.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.06985)> _
    Public DimF As InputDouble
    
    #End Region

    #Region "Output Definitions"
    
    ''' <summary>
    ''' The datum point output is created at the equipment origin by CreateDatumPoint1; the
    ''' attribute manages the IJUADATUMSHAPE interface with status value 0.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), _
     CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
    Public DatumPoint1 As AssemblyOutput
    
    ''' <summary>
    ''' CablePort1 is placed by EvaluateCablePort1 at z = +0.825E/2; CablePort2 below carries the
    ''' same attribute and is placed at -0.825E/2.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), _
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort1 As AssemblyOutput
    
    <AssemblyOutput(3, "CablePort2"), _
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort2 As AssemblyOutput

    #End Region

    #Region "Physical Aspect Definition"

'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
' DEFINITION OF PHYSICAL ASPECT.  OUTPUTS ARE INTERPRETED IN METERS.
'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))> _
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Holds a flat copy of a PipePortDef's end, flange, liner, diameter, rating and schedule
    ''' values so they can be read without the catalog object; only the constructor fills it.
    ''' </summary>
    Private Class PipingPort
        Public EndPractice As Int64
        Public EndPreparation As Int64
        Public EndStandard As Int64
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        Public FlangeProjection As Double
        Public FlangeProjectionOrSocketOffset As Double
        Public FlowDirection As Int64
        Public ID As String
        Public LinerThicknessAtFaceOfFlange As Double
        Public LinerThicknessAtInsideDiameter As Double
        Public NPD As Double
        Public NPDUnitType As String
        Public PipingInsideDiameter As Double
        Public PipingOutsideDiameter As Double
        Public PipingPointBasis As Int64
        Public PortIndex As Int64
        Public PressureRating As Int64
        Public RaisedFaceOrSocketDiameter As Double
        Public RatingPractice As Int64
        Public ReinforcedWallThickness As Double
        Public SchedulePractice As Int64
        Public ScheduleThickness As Int64
        Public SeatingDepth As Double
        Public SeatingOrGrooveOrSocketDepth As Double
        Public TerminationClass As Int64
        Public TerminationSubClass As Int64
        Public WallThicknessOrGrooveSetback As Double

        ''' <summary>
        ''' Copies each PipePortDef property across one to one. The exceptions are FlangeProjection
        ''' and SeatingDepth, which are filled from the combined properties only when
        ''' TerminationClass is 5 and are zero otherwise. The combined properties themselves are
        ''' always copied too.
        ''' </summary>
        Public Sub New(pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' For example, TerminationClass 5 with an offset of 0.01 gives FlangeProjection 0.01.
            ' Any other class gives FlangeProjection 0, while FlangeProjectionOrSocketOffset still
            ' holds 0.01.
            If pipePortDef.TerminationClass = 5 Then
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
            ' The NPD value is split into its numeric size and its unit string, so NPD alone
            ' carries no unit and must be read together with NPDUnitType.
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

    ''' <summary>
    ''' Builds a placement matrix from a translation and three angles in radians. The angles become
    ''' a unit quaternion, the quaternion becomes a rotation in indices 0–2, 4–6 and 8–10 (where
    ''' local X, Y and Z go), and the translation goes to indices 12–14 with 1 at index 15. No
    ''' return type is declared, so the result is Object; ConstructOutputs multiplies it directly,
    ''' while the port methods cast it with CType.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        ' The sx2/cx2 pair is the half angle of the Y component and the sy2/cy2 pair that of the X
        ' component, despite the names; sz2/cz2 come from Z.
        Dim sx2 As Double = Sin(eulerAngles.Y / 2)
        Dim cx2 As Double = Cos(eulerAngles.Y / 2)
        Dim sz2 As Double = Sin(eulerAngles.Z / 2)
        Dim cz2 As Double = Cos(eulerAngles.Z / 2)
        Dim sy2 As Double = Sin(eulerAngles.X / 2)
        Dim cy2 As Double = Cos(eulerAngles.X / 2)

        Dim c2c3 As Double = cx2 * cz2
        Dim s1s3 As Double = sx2 * sz2

        ' This is the roll-pitch-yaw conversion with X as roll, Y as pitch and Z as yaw. For
        ' angles (0, π, 0) the half angles give qx = 0, qy = 1, qz = 0, qw = 0, which is a half
        ' turn about Y.
        Dim qx As Double = sy2 * c2c3 - cy2 * s1s3
        Dim qy As Double = cy2 * sx2 * cz2 + sy2 * cx2 * sz2
        Dim qz As Double = cy2 * cx2 * sz2 - sy2 * sx2 * cz2
        Dim qw As Double = cy2 * c2c3 + sy2 * s1s3

        Dim geometryTransformationMatrix As New Matrix4X4()
        ' For q = (0, 1, 0, 0), index 0 is -1, index 5 is 1 and index 10 is -1, so X and Z flip
        ' sign and a projection built along +X runs along -X. For (0, π/2, 0), q = (0, √2/2, 0,
        ' √2/2) and index 2 becomes -1, so X maps to -Z. For zero angles, q = (0, 0, 0, 1) and the
        ' rotation is identity.
        geometryTransformationMatrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        geometryTransformationMatrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        geometryTransformationMatrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        geometryTransformationMatrix.SetIndexValue(3, 0)
        geometryTransformationMatrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        geometryTransformationMatrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        geometryTransformationMatrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        geometryTransformationMatrix.SetIndexValue(7, 0)
        geometryTransformationMatrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        geometryTransformationMatrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        geometryTransformationMatrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        geometryTransformationMatrix.SetIndexValue(11, 0)
        ' With the rotation in the upper block and the translation in the last row, a shape's
        ' local origin lands exactly at the translation whatever the angles are.
        geometryTransformationMatrix.SetIndexValue(12, translation.X)
        geometryTransformationMatrix.SetIndexValue(13, translation.Y)
        geometryTransformationMatrix.SetIndexValue(14, translation.Z)
        geometryTransformationMatrix.SetIndexValue(15, 1)

        Return geometryTransformationMatrix
    End Function

    ''' <summary>
    ''' Builds every solid of the Physical aspect with the same steps for each piece. It computes a
    ''' local translation and angles, turns them into a matrix and composes it with the group matrix
    ''' (body, bolt group or switch). It then resets the helper's active matrix to a new Matrix4X4
    ''' so the helper adds no placement of its own, creates the shape at the origin, transforms it
    ''' and stores it under a fixed output name. Most pieces sit under a positive-length guard, and
    ''' a failed guard leaves that named output unset.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim symbolGeometryHelper As New SymbolGeometryHelper
            Dim bodyBox1 As BusinessObject
            Dim bodyBox2 As BusinessObject
            Dim bodyBox3 As BusinessObject
            Dim bodyBox4 As BusinessObject
            Dim bodyPrism1 As BusinessObject
            Dim bodyPrism2 As BusinessObject
            Dim conduitCylinder1 As BusinessObject
            Dim bolt1 As BusinessObject
            Dim mountBox1 As BusinessObject
            Dim mountCylinder1 As BusinessObject
            Dim bolt2 As BusinessObject
            Dim mountBox2 As BusinessObject
            Dim mountCylinder2 As BusinessObject
            Dim bolt3 As BusinessObject
            Dim mountBox3 As BusinessObject
            Dim mountCylinder3 As BusinessObject
            Dim bolt4 As BusinessObject
            Dim mountBox4 As BusinessObject
            Dim mountCylinder4 As BusinessObject
            Dim switchBox1 As BusinessObject
            Dim switchCylinder1 As BusinessObject
            Dim geometryTransformationMatrix As New Matrix4X4
            Dim bodyTransform As New Matrix4X4
            Dim boltTransform1 As New Matrix4X4
            Dim boltTransform2 As New Matrix4X4
            Dim boltTransform3 As New Matrix4X4
            Dim boltTransform4 As New Matrix4X4
            Dim switchTransform As New Matrix4X4
            Dim translation As New Vector(0, 0, 0)
            Dim eulerAngles As New Vector(0, 0, 0)
            Dim collection3PosB1 As Collection(Of Position)
            Dim collection3PosB2 As Collection(Of Position)
            Dim collection3PosB3 As Collection(Of Position)
            Dim collection3PosB4 As Collection(Of Position)
            Dim collection3PosBOLTBOX1 As Collection(Of Position)
            Dim collection3PosBOLTBOX2 As Collection(Of Position)
            Dim collection3PosBOLTBOX3 As Collection(Of Position)
            Dim collection3PosBOLTBOX4 As Collection(Of Position)
            Dim collection3PosSWITCHBOX As Collection(Of Position)
            Dim bodybox1Geometry As Geometry3d
            Dim bodybox2Geometry As Geometry3d
            Dim bodybox3Geometry As Geometry3d
            Dim bodybox4Geometry As Geometry3d
            Dim bodyprism1Geometry As Geometry3d
            Dim bodyprism2Geometry As Geometry3d
            Dim conduitCyl1Geometry As Geometry3d
            Dim bolt1Geometry As Geometry3d
            Dim mountBox1Geometry As Geometry3d
            Dim mountCylinder1Geometry As Geometry3d
            Dim bolt2Geometry As Geometry3d
            Dim mountBox2Geometry As Geometry3d
            Dim mountCylinder2Geometry As Geometry3d
            Dim bolt3Geometry As Geometry3d
            Dim mountBox3Geometry As Geometry3d
            Dim mountCylinder3Geometry As Geometry3d
            Dim bolt4Geometry As Geometry3d
            Dim mountBox4Geometry As Geometry3d
            Dim mountCylinder4Geometry As Geometry3d
            Dim switchBox1Geometry As Geometry3d
            Dim switchCylinder1Geometry As Geometry3d

            ' The body group has zero translation and zero angles, which give q = (0, 0, 0, 1) and
            ' an identity matrix, so each body piece is placed by its own matrix alone.
            bodyTransform = GetTransformationMatrix(translation, eulerAngles)

            '''''''''''''''''''''''''''''''''''''''''''''''''''
            'GEOMETRY OBJECTS USED FOR BODY ASSEMBLY
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            'CREATES COMPONENT BODYBOX1 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.45 > 0) Then
                ' BodyBox1 is a 0.8C × 0.8E rectangle in the local YZ plane, projected 0.45A along
                ' X and flipped by the half turn about Y. Starting at x = -0.15A it runs to -0.6A,
                ' which is -0.0368 m to -0.1471 m with the default A.
                translation = New Vector(-DimA.Value * 0.15, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                ' The group matrix is on the left and the local matrix on the right; every piece
                ' in this method uses this same order.
                geometryTransformationMatrix = bodyTransform * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                collection3PosB1 = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' The fifth position repeats the first, which closes the rectangle outline before
                ' it is projected.
                collection3PosB1.Add(New Position(0, -(DimC.Value * 0.8) / 2, -(DimE.Value * 0.8) / 2, False))
                collection3PosB1.Add(New Position(0, DimC.Value * 0.8 / 2, -(DimE.Value * 0.8) / 2, False))
                collection3PosB1.Add(New Position(0, DimC.Value * 0.8 / 2, DimE.Value * 0.8 / 2, False))
                collection3PosB1.Add(New Position(0, -(DimC.Value * 0.8) / 2, DimE.Value * 0.8 / 2, False))
                collection3PosB1.Add(New Position(0, -(DimC.Value * 0.8) / 2, -(DimE.Value * 0.8) / 2, False))
                bodybox1Geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(collection3PosB1), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimA.Value * 0.45, True)
                bodybox1Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("BodyBox1") = bodybox1Geometry
            End If

            'CREATES COMPONENT BODYBOX2 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.15 > 0) Then
                ' BodyBox2 has the full C × E section and is projected 0.15A. It starts at x =
                ' -0.6A, where BodyBox1 ends, and reaches -0.75A, where BodyPrism2 is placed.
                translation = New Vector(-DimA.Value * 0.6, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = bodyTransform * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                collection3PosB2 = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                collection3PosB2.Add(New Position(0, -DimC.Value / 2, -DimE.Value / 2, False))
                collection3PosB2.Add(New Position(0, DimC.Value / 2, -DimE.Value / 2, False))
                collection3PosB2.Add(New Position(0, DimC.Value / 2, DimE.Value / 2, False))
                collection3PosB2.Add(New Position(0, -DimC.Value / 2, DimE.Value / 2, False))
                collection3PosB2.Add(New Position(0, -DimC.Value / 2, -DimE.Value / 2, False))
                bodybox2Geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(collection3PosB2), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimA.Value * 0.15, True)
                bodybox2Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("BodyBox2") = bodybox2Geometry
            End If
            ' BodyBox3 and BodyBox4 are two thin 0.1C × 0.2E blocks projected 0.2A, starting
            ' 0.025A beyond the start of BodyBox2 and sharing the same guard.
            If (DimA.Value * 0.2 > 0) Then
                ' The block is centred at y = C/2, on BodyBox2's side face, and at z = 0.4E - 0.1E
                ' = 0.3E. That keeps its 0.2E height inside the 0.8E band, so with the default E
                ' it sits at z = 0.0950 m.
                translation = New Vector(-DimA.Value * 0.6 + DimA.Value * 0.025, DimC.Value / 2, -DimE.Value * 0.2 / 2 + DimE.Value * 0.8 / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = bodyTransform * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                collection3PosB3 = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                collection3PosB3.Add(New Position(0, -(DimC.Value * 0.1) / 2, -(DimE.Value * 0.2) / 2, False))
                collection3PosB3.Add(New Position(0, DimC.Value * 0.1 / 2, -(DimE.Value * 0.2) / 2, False))
                collection3PosB3.Add(New Position(0, DimC.Value * 0.1 / 2, DimE.Value * 0.2 / 2, False))
                collection3PosB3.Add(New Position(0, -(DimC.Value * 0.1) / 2, DimE.Value * 0.2 / 2, False))
                collection3PosB3.Add(New Position(0, -(DimC.Value * 0.1) / 2, -(DimE.Value * 0.2) / 2, False))
                bodybox3Geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(collection3PosB3), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimA.Value * 0.2, True)
                bodybox3Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("BodyBox3") = bodybox3Geometry
            End If
            If (DimA.Value * 0.2 > 0) Then
                ' This is the same block on the opposite Z side, at z = 0.1E - 0.4E = -0.3E.
                translation = New Vector(-DimA.Value * 0.6 + DimA.Value * 0.025, DimC.Value / 2, DimE.Value * 0.2 / 2 - DimE.Value * 0.8 / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = bodyTransform * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                collection3PosB4 = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                collection3PosB4.Add(New Position(0, -(DimC.Value * 0.1) / 2, -(DimE.Value * 0.2) / 2, False))
                collection3PosB4.Add(New Position(0, DimC.Value * 0.1 / 2, -(DimE.Value * 0.2) / 2, False))
                collection3PosB4.Add(New Position(0, DimC.Value * 0.1 / 2, DimE.Value * 0.2 / 2, False))
                collection3PosB4.Add(New Position(0, -(DimC.Value * 0.1) / 2, DimE.Value * 0.2 / 2, False))
                collection3PosB4.Add(New Position(0, -(DimC.Value * 0.1) / 2, -(DimE.Value * 0.2) / 2, False))
                bodybox4Geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(collection3PosB4), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimA.Value * 0.2, True)
                bodybox4Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("BodyBox4") = bodybox4Geometry
            End If
            'CREATES COMPONENT BODYPRISM1 CONSTRUCTION PARAMETERS
            Dim bTapered As Boolean = True
            ' BodyPrism1 sits at x = -0.05A and its height 0.1A matches the gap to BodyBox1's
            ' start at -0.15A. Its two sections, 0.7C × 0.7E and 0.8C × 0.8E, step up to
            ' BodyBox1's 0.8 section. Unlike the boxes it has no length guard.
            translation = New Vector(-DimA.Value * 0.05, 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            geometryTransformationMatrix = bodyTransform * geometryTransformationMatrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            bodyprism1Geometry = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimC.Value * 0.7, DimE.Value * 0.7, DimC.Value * 0.8, DimE.Value * 0.8, DimA.Value * 0.1, True)
            ' The extra fixed matrix has one 1 in each of the first three rows and columns in a
            ' rotating pattern, so it is a cyclic permutation of the axes. It is composed with the
            ' placement, so the trapezoid is re-oriented before the half turn and offset apply.
            bodyprism1Geometry.Transform(geometryTransformationMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("BodyPrism1") = bodyprism1Geometry
            'CREATES COMPONENT BODYPRISM2 CONSTRUCTION PARAMETERS
            Dim iTapered As Boolean = True
            ' BodyPrism2 sits at x = -0.75A, where BodyBox2 ends, and tapers from the 0.8 to the
            ' 0.75 fraction of C and E over a height of 0.1A; it is also unguarded.
            translation = New Vector(-DimA.Value * 0.75, 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            geometryTransformationMatrix = bodyTransform * geometryTransformationMatrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            bodyprism2Geometry = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimC.Value * 0.8, DimE.Value * 0.8, DimC.Value * 0.75, DimE.Value * 0.75, DimA.Value * 0.1, True)
            bodyprism2Geometry.Transform(geometryTransformationMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("BodyPrism2") = bodyprism2Geometry
            'CREATES COMPONENT CONDUITCYLINDER1 CONSTRUCTION PARAMETERS
            If (DimE.Value * 0.825 > 0) Then
                ' The conduit uses exactly CablePort1's translation and angles, so its start
                ' coincides with that port, and its length 0.825E equals the Z distance between
                ' the two ports. The quarter turn about Y maps local X to -Z.
                translation = New Vector(-DimF.Value, 0, DimE.Value * 0.825 / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = bodyTransform * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius is ConDia/2, e.g. 0.0127 m by default. This piece is guarded by E
                ' rather than A.
                conduitCyl1Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimConDia.Value / 2, DimE.Value * 0.825)
                conduitCyl1Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("ConduitCylinder1") = conduitCyl1Geometry

            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            'GEOMETRY OBJECTS USED FOR BOLTBOX1 ASSEMBLY
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            translation = New Vector(0, 0, 0)
            ' Bolt group 1 has zero angles and zero translation, so its matrix is identity and its
            ' pieces keep their local placements.
            eulerAngles = New Vector(0, 0, 0)
            boltTransform1 = GetTransformationMatrix(translation, eulerAngles)
            'CREATES COMPONENT BOLT1 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.05 > 0) Then
                ' Each bolt is a cylinder of radius BoltDia/2 and length 0.05A, placed at (0,
                ' -B/2, D/2) with a half turn about Y. Within a group, Bolt and MountCylinder
                ' share this placement and length and differ only in radius.
                translation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform1 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                bolt1Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                bolt1Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("Bolt1") = bolt1Geometry
            End If
            'CREATES COMPONENT MOUNTBOX1 CONSTRUCTION PARAMETERS
            If (DimD.Value * 0.2 > 0) Then
                ' The mount box is a 3·BoltDia × 0.05A rectangle projected 0.2D and offset -0.025A
                ' in X, which is half the bolt length. Its quarter turn about Y maps local X to
                ' -Z, so the 0.2D depth runs along Z rather than X.
                translation = New Vector(-DimA.Value * 0.05 / 2, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform1 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                collection3PosBOLTBOX1 = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                collection3PosBOLTBOX1.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, -(DimA.Value * 0.05) / 2, False))
                collection3PosBOLTBOX1.Add(New Position(0, DimBoltDia.Value * 3 / 2, -(DimA.Value * 0.05) / 2, False))
                collection3PosBOLTBOX1.Add(New Position(0, DimBoltDia.Value * 3 / 2, DimA.Value * 0.05 / 2, False))
                collection3PosBOLTBOX1.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, DimA.Value * 0.05 / 2, False))
                collection3PosBOLTBOX1.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, -(DimA.Value * 0.05) / 2, False))
                ' The depth 0.2D is why this piece is guarded by D while the bolt and mount
                ' cylinder are guarded by A.
                mountBox1Geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(collection3PosBOLTBOX1), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimD.Value * 0.2, True)
                mountBox1Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("MountBox1") = mountBox1Geometry
            End If
            'CREATES COMPONENT MOUNTCYLINDER1 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.05 > 0) Then
                translation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform1 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius 1.5·BoltDia is three times the bolt radius, so the mount cylinder
                ' encloses the bolt over the same length.
                mountCylinder1Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value * 3 / 2, DimA.Value * 0.05)
                mountCylinder1Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("MountCylinder1") = mountCylinder1Geometry
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            'GEOMETRY OBJECTS USED FOR BOLTBOX2 ASSEMBLY
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            translation = New Vector(0, DimB.Value, 0)
            ' Group 2 translates by (0, B, 0) with no rotation. Since the local half turn about Y
            ' leaves Y unchanged, the bolt's y = -B/2 becomes +B/2, e.g. +0.0635 m against -0.0635
            ' m for group 1 with the default B.
            eulerAngles = New Vector(0, 0, 0)
            boltTransform2 = GetTransformationMatrix(translation, eulerAngles)
            'CREATES COMPONENT BOLT2 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.05 > 0) Then
                translation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform2 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                bolt2Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                bolt2Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("Bolt2") = bolt2Geometry
            End If
            'CREATES COMPONENT MOUNTBOX2 CONSTRUCTION PARAMETERS
            If (DimD.Value * 0.2 > 0) Then
                translation = New Vector(-DimA.Value * 0.05 / 2, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform2 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                collection3PosBOLTBOX2 = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                collection3PosBOLTBOX2.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, -(DimA.Value * 0.05) / 2, False))
                collection3PosBOLTBOX2.Add(New Position(0, DimBoltDia.Value * 3 / 2, -(DimA.Value * 0.05) / 2, False))
                collection3PosBOLTBOX2.Add(New Position(0, DimBoltDia.Value * 3 / 2, DimA.Value * 0.05 / 2, False))
                collection3PosBOLTBOX2.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, DimA.Value * 0.05 / 2, False))
                collection3PosBOLTBOX2.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, -(DimA.Value * 0.05) / 2, False))
                mountBox2Geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(collection3PosBOLTBOX2), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimD.Value * 0.2, True)
                mountBox2Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("MountBox2") = mountBox2Geometry
            End If
            'CREATES COMPONENT MOUNTCYLINDER2 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.05 > 0) Then
                translation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform2 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                mountCylinder2Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value * 3 / 2, DimA.Value * 0.05)
                mountCylinder2Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("MountCylinder2") = mountCylinder2Geometry
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            'GEOMETRY OBJECTS USED FOR BOLTBOX3 ASSEMBLY
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            translation = New Vector(-DimA.Value * 0.05, 0, 0)
            ' Groups 3 and 4 add an X offset of -0.05A (one bolt length) and a half turn about Y.
            ' Combined with each bolt's own half turn about the same axis, the rotations total a
            ' full turn and cancel, so these bolts and mount cylinders are not flipped like those
            ' in groups 1 and 2.
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform3 = GetTransformationMatrix(translation, eulerAngles)
            'CREATES COMPONENT BOLT3 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.05 > 0) Then
                translation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform3 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                bolt3Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                bolt3Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("Bolt3") = bolt3Geometry
            End If
            'CREATES COMPONENT MOUNTBOX3 CONSTRUCTION PARAMETERS
            If (DimD.Value * 0.2 > 0) Then
                translation = New Vector(-DimA.Value * 0.05 / 2, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform3 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                collection3PosBOLTBOX3 = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                collection3PosBOLTBOX3.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, -(DimA.Value * 0.05) / 2, False))
                collection3PosBOLTBOX3.Add(New Position(0, DimBoltDia.Value * 3 / 2, -(DimA.Value * 0.05) / 2, False))
                collection3PosBOLTBOX3.Add(New Position(0, DimBoltDia.Value * 3 / 2, DimA.Value * 0.05 / 2, False))
                collection3PosBOLTBOX3.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, DimA.Value * 0.05 / 2, False))
                collection3PosBOLTBOX3.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, -(DimA.Value * 0.05) / 2, False))
                mountBox3Geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(collection3PosBOLTBOX3), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimD.Value * 0.2, True)
                mountBox3Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("MountBox3") = mountBox3Geometry
            End If
            'CREATES COMPONENT MOUNTCYLINDER3 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.05 > 0) Then
                translation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform3 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                mountCylinder3Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value * 3 / 2, DimA.Value * 0.05)
                mountCylinder3Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("MountCylinder3") = mountCylinder3Geometry
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            'GEOMETRY OBJECTS USED FOR BOLTBOX4 ASSEMBLY
            '''''''''''''''''''''''''''''''''''''''''''''''''''
            translation = New Vector(-DimA.Value * 0.05, DimB.Value, 0)
            ' Group 4 combines group 2's Y offset of B with group 3's X offset and half turn.
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform4 = GetTransformationMatrix(translation, eulerAngles)
            'CREATES COMPONENT BOLT4 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.05 > 0) Then
                translation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform4 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                bolt4Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                bolt4Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("Bolt4") = bolt4Geometry
            End If
            'CREATES COMPONENT MOUNTBOX4 CONSTRUCTION PARAMETERS
            If (DimD.Value * 0.2 > 0) Then
                translation = New Vector(-DimA.Value * 0.05 / 2, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform4 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                collection3PosBOLTBOX4 = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                collection3PosBOLTBOX4.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, -(DimA.Value * 0.05) / 2, False))
                collection3PosBOLTBOX4.Add(New Position(0, DimBoltDia.Value * 3 / 2, -(DimA.Value * 0.05) / 2, False))
                collection3PosBOLTBOX4.Add(New Position(0, DimBoltDia.Value * 3 / 2, DimA.Value * 0.05 / 2, False))
                collection3PosBOLTBOX4.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, DimA.Value * 0.05 / 2, False))
                collection3PosBOLTBOX4.Add(New Position(0, -(DimBoltDia.Value * 3) / 2, -(DimA.Value * 0.05) / 2, False))
                mountBox4Geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(collection3PosBOLTBOX4), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimD.Value * 0.2, True)
                mountBox4Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("MountBox4") = mountBox4Geometry
            End If
            'CREATES COMPONENT MOUNTCYLINDER4 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.05 > 0) Then
                translation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = boltTransform4 * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                mountCylinder4Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value * 3 / 2, DimA.Value * 0.05)
                mountCylinder4Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("MountCylinder4") = mountCylinder4Geometry
            End If
            ''''''''''''''''''''''''''''''
            'GEOMETRY OBJECTS USED FOR SWITCH ASSEMBLY
            ''''''''''''''''''''''''''''''

            translation = New Vector(0, DimB.Value / 3, 0)
            ' The switch group shifts by B/3 in Y and has no rotation.
            eulerAngles = New Vector(0, 0, 0)
            switchTransform = GetTransformationMatrix(translation, eulerAngles)
            'CREATES COMPONENT SWITCHBOX1 CONSTRUCTION PARAMETERS
            If (DimC.Value * 0.4 > 0) Then
                ' The switch box has a local translation of 0.05A - A = -0.95A in X, e.g. -0.2329
                ' m with the default A. The -π/2 turn about Z maps local X to -Y, so its 0.4C
                ' projection runs along -Y.
                translation = New Vector(DimA.Value * 0.1 / 2 - DimA.Value, 0, 0)
                eulerAngles = New Vector(0, 0, -Math.PI / 2)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = switchTransform * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                collection3PosSWITCHBOX = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                collection3PosSWITCHBOX.Add(New Position(0, -(DimA.Value * 0.1) / 2, -DimConDia.Value / 2, False))
                collection3PosSWITCHBOX.Add(New Position(0, DimA.Value * 0.1 / 2, -DimConDia.Value / 2, False))
                collection3PosSWITCHBOX.Add(New Position(0, DimA.Value * 0.1 / 2, DimConDia.Value / 2, False))
                collection3PosSWITCHBOX.Add(New Position(0, -(DimA.Value * 0.1) / 2, DimConDia.Value / 2, False))
                collection3PosSWITCHBOX.Add(New Position(0, -(DimA.Value * 0.1) / 2, -DimConDia.Value / 2, False))
                switchBox1Geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(collection3PosSWITCHBOX), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimC.Value * 0.4, True)
                switchBox1Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("SwitchBox1") = switchBox1Geometry
            End If
            'CREATES COMPONENT SWITCHCYLINDER1 CONSTRUCTION PARAMETERS
            If (DimA.Value * 0.15 > 0) Then
                ' The switch cylinder has a local offset of -0.85A, radius ConDia/2 and length
                ' 0.15A, with the same half turn about Y as the body pieces.
                translation = New Vector(-DimA.Value * 0.85, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                geometryTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                geometryTransformationMatrix = switchTransform * geometryTransformationMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                switchCylinder1Geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimConDia.Value / 2, DimA.Value * 0.15)
                switchCylinder1Geometry.Transform(geometryTransformationMatrix)
                SimplePhysical.Outputs("SwitchCylinder1") = switchCylinder1Geometry
            End If
            ' These blocks recompute the body, bolt-group and switch matrices five times over with
            ' the same values as the group setups above; none of them creates, transforms or
            ' stores any geometry.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            bodyTransform = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform1 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform2 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform3 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, DimB.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform4 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            switchTransform = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            bodyTransform = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform1 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform2 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform3 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, DimB.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform4 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            switchTransform = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            bodyTransform = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform1 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform2 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform3 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, DimB.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform4 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            switchTransform = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            bodyTransform = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform1 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform2 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform3 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, DimB.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform4 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            switchTransform = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            bodyTransform = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform1 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            boltTransform2 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform3 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimA.Value * 0.05, DimB.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            boltTransform4 = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimB.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            switchTransform = GetTransformationMatrix(translation, eulerAngles)

        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the assembly outputs in a fixed order: cache the occurrence, then the datum point,
    ''' the two cable ports and finally EvaluateWeightCG. Each output follows the same rule. It is
    ''' skipped if the user deleted it, created if it has no object yet, and otherwise re-evaluated
    ''' only when the user has not taken control of its behaviour.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' DirectCast throws InvalidCastException if the occurrence is not an Equipment. This
            ' assignment must come before the cable port calls, which dereference _equipment.
            _equipment = DirectCast(Occurrence, Equipment)
            If DatumPoint1.HasBeenDeletedByUser = False Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' An output can be deleted on its own only while its behaviour is user-controlled;
                ' otherwise it stays tied to the assembly.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            If CablePort1.HasBeenDeletedByUser = False Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            If CablePort2.HasBeenDeletedByUser = False Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            ' The weight and CG step runs last, after every non-deleted output has been created or
            ' re-evaluated.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates cable port 1 on the equipment under its part number, then applies the same placement
    ''' used on every later re-evaluation, so a new port and an updated port end up identical. This
    ''' is reached only when CablePort1.Output is Nothing, and that value is what ReferenceGeometry
    ''' receives.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim portObject As BusinessObject = port
        EvaluateCablePort1(portObject)
        Return portObject
    End Function

    ''' <summary>
    ''' The placement is the equipment matrix composed with the local matrix for (-F, 0, 0.825E/2)
    ''' and a quarter turn about Y. The composite's origin becomes the port location and its X axis
    ''' the normal; locally that quarter turn sends X to -Z. The defaults give a local point of
    ''' (-0.06985, 0, 0.130654).
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)
        ' The placement type is set to enumeration value 9 on every evaluation, not only when the
        ' port is created.
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translation As New Vector(-DimF.Value, 0, DimE.Value * 0.825 / 2)
        Dim eulerAngles As New Vector(0, Math.PI / 2, 0)
        Dim matrix As Matrix4X4 = (_equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4))
        port.Location = matrix.Origin
        port.NormalVector = matrix.XAxis
    End Sub

    ''' <summary>
    ''' This matches CreateCablePort1 except for port index 2, and it hands off to
    ''' EvaluateCablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim portObject As BusinessObject = port
        EvaluateCablePort2(portObject)
        Return portObject
    End Function

    ''' <summary>
    ''' This differs from port 1 only in the sign of Z (-0.825E/2); the normal is the same, so both
    ''' ports face the same way.
    ''' </summary>
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translation As New Vector(-DimF.Value, 0, -DimE.Value * 0.825 / 2)
        Dim eulerAngles As New Vector(0, Math.PI / 2, 0)
        Dim matrix As Matrix4X4 = (_equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4))
        port.Location = matrix.Origin
        port.NormalVector = matrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the origin with aspect value 256 and axis
    ''' direction value 0, then positions it through EvaluateDatumPoint1.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim p0 As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)
        Dim point As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), p0, False)
        Dim pointObject As BusinessObject = point
        EvaluateDatumPoint1(pointObject)
        Return pointObject
    End Function

    ''' <summary>
    ''' Keeps the datum at local (0, 0, 0) relative to its parent on every evaluation, so it follows
    ''' the equipment origin.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
        Dim point As GenericShape = DirectCast(businessObject, GenericShape)
        Dim localPosition As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)
        SetChildPositonRelativeToParent(point, localPosition)
    End Sub

    ''' <summary>
    ''' Returns Math.Atan(d) in radians, within -π/2 to π/2; for example, d = 1 gives π/4.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG with an empty body, so the call at the end of EvaluateAssembly
    ''' computes nothing.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

End Class
