' Builds the physical solids of a parameterized equipment symbol from seven dimension inputs and
' keeps one datum point on the placed assembly. ConstructOutputs makes each solid from a local
' profile or primitive, places it with a matrix from GetTransformationMatrix and stores it under a
' fixed name in the SimplePhysical aspect. The bracket pieces use an identity base frame; the
' other group uses a frame raised by DimW*0.6 and turned about Y by -DimRotAngle.
' EvaluateAssembly, a separate step, creates or re-places DatumPoint1 at the equipment origin
' unless the user deleted or controls it, then calls EvaluateWeightCG. PipingPort copies a pipe
' port definition into plain fields.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' The set of outputs can vary, because every piece in ConstructOutputs except
''' TruncatedRectangularPrism1 is emitted only when its guard value is positive.
''' </summary>
<CacheOption(CacheOptionType.CatalogAndInstanceData)> _
<VariableOutputs()> _
<Ingr.SP3D.Common.Middle.Services.SymbolVersion("1.0.0.0")> _
Public Class FMVA
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

    ''' <summary>
    ''' Assigned at the start of EvaluateAssembly from Me.Occurrence, where the DirectCast throws if
    ''' the occurrence is not an Equipment.
    ''' </summary>
    Dim _equipment As Equipment

    ''' <summary>
    ''' Input 1 is the catalog part, and the dimension inputs continue at indices 2 to 8.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Each InputDouble gives an index, a name, a description and a default. The worked numbers in
    ''' this class use these defaults: DimBoltDia 0.01397, DimBoltDist 0.12065, DimBrL 0.44831, DimL
    ''' 0.3937, DimThk 0.1778 and DimW 0.3048. Almost every size in ConstructOutputs is a fixed
    ''' fraction of DimW, DimThk or DimL, so changing one input rescales many pieces at once.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.01397)> Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltDist", "Bolting Distance", 0.12065)> Public DimBoltDist As InputDouble
    <InputDouble(4, "DimBrL", "Bracket Length", 0.44831)> Public DimBrL As InputDouble
    <InputDouble(5, "DimL", "LED Length", 0.3937)> Public DimL As InputDouble
    ''' <summary>
    ''' DimRotAngle reaches Math.Sin and Math.Cos through GetTransformationMatrix, so it is read as
    ''' radians; its default of 0 leaves the second group of solids untilted.
    ''' </summary>
    <InputDouble(6, "DimRotAngle", "LED Rotation Angle", 0.0)> Public DimRotAngle As InputDouble
    <InputDouble(7, "DimThk", "LED Thickness", 0.1778)> Public DimThk As InputDouble
    <InputDouble(8, "DimW", "LED Width", 0.3048)> Public DimW As InputDouble

    ''' <summary>
    ''' The datum point is an assembly output, not part of the physical aspect; EvaluateAssembly
    ''' creates it on demand and honours the user deleting it or taking control of it.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Show)> Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    ''' <summary>
    ''' Every solid from ConstructOutputs is stored here under a fixed string key: BracketBox1 to
    ''' BracketBox9, Cylinder1 to Cylinder4, Box1 to Box4, TriangularSolid1 and TriangularSolid2,
    ''' and TruncatedRectangularPrism1.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Flat copy of a pipe port definition; all fields hold Double, Long or String values read once
    ''' in the constructor, so later changes to the source definition do not show up here.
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
        ''' Copies the definition field by field; the Long fields take whatever codes the definition
        ''' holds, with no validation or translation.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' Only for termination class 5 do FlangeProjection and SeatingDepth take the
            ' definition's offset and depth values; every other class gets 0.0 for both. The
            ' combined fields FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are
            ' still copied unchanged for all classes.
            If (pipePortDef.TerminationClass = 5) Then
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
            ' The nominal diameter is split into a numeric size and a units string, so NPD has to
            ' be read together with NPDUnitType.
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

    ' ********************************************************************************************** 
    '   02FMVA:ConstructOutputs
    '   ADDED COORDINATE SYSTEM (DO NOT REMOVE OR CHANGE THIS LINE)
    ' ********************************************************************************************** 
    Private Function GetTransformationMatrix(translation As Ingr.SP3D.Common.Middle.Vector, eulerAngles As Ingr.SP3D.Common.Middle.Vector) As Object
        ' The half-angles feed a unit quaternion. eulerAngles.X drives the sy/cy pair, Y the sr/cr
        ' pair and Z the sp/cp pair, so the variable letters do not follow the vector components.
        ' Angles are in radians, as Math.Sin and Math.Cos require.
        Dim sr As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cr As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sp As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cp As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sy As Double = Math.Sin(eulerAngles.X / 2)
        Dim cy As Double = Math.Cos(eulerAngles.X / 2)

        ' qz ends up as the scalar part of the quaternion: with all angles 0 it is 1, while qw, qx
        ' and qy are 0.
        Dim cr_cp As Double = cr * cp
        Dim sr_sp As Double = sr * sp
        Dim qw As Double = sy * cr_cp - cy * sr_sp
        Dim qx As Double = cy * sr * cp + sy * cr * sp
        Dim qy As Double = cy * cr * sp - sy * sr * cp
        Dim qz As Double = cy * cr_cp + sy * sr_sp

        Dim matrix As New Ingr.SP3D.Common.Middle.Matrix4X4()
        ' Elements 0–2, 4–6 and 8–10 hold the rotated local X, Y and Z axes, in the same layout
        ' that puts the translation in 12–14. Worked case: an X angle of π/2 with the others 0
        ' gives qw = qz = 0.7071 and qx = qy = 0. Elements 0–2 are then (1,0,0), 4–6 are (0,0,1)
        ' and 8–10 are (0,−1,0), a quarter turn about X. A Y angle of −π/2 puts (0,0,1) in
        ' elements 0–2, sending local X to +Z.
        matrix.SetIndexValue(0, qz * qz + qw * qw - qx * qx - qy * qy)
        matrix.SetIndexValue(1, 2 * qw * qx + 2 * qz * qy)
        matrix.SetIndexValue(2, 2 * qw * qy - 2 * qz * qx)
        matrix.SetIndexValue(3, 0)

        matrix.SetIndexValue(4, 2 * qw * qx - 2 * qz * qy)
        matrix.SetIndexValue(5, qz * qz - qw * qw + qx * qx - qy * qy)
        matrix.SetIndexValue(6, 2 * qx * qy + 2 * qz * qw)
        matrix.SetIndexValue(7, 0)

        matrix.SetIndexValue(8, 2 * qw * qy + 2 * qz * qx)
        matrix.SetIndexValue(9, 2 * qx * qy - 2 * qz * qw)
        matrix.SetIndexValue(10, qz * qz - qw * qw - qx * qx + qy * qy)
        matrix.SetIndexValue(11, 0)

        ' The local origin is carried exactly to the translation point. Element 15 is 1 and
        ' elements 3, 7 and 11 are 0, which keeps the matrix affine.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        Return matrix
    End Function


    ''' <summary>
    ''' Override of construct outputs - all parts and ports should be created here based off of the user inputs from facets.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        ' Every block below follows the same steps. It computes a translation and Euler angles,
        ' turns them into a matrix, composes that with a base frame, builds the solid about its
        ' local origin, transforms it and stores it by key. Blocks share only scratch variables
        ' that each one overwrites before use. The group pieces also depend on componentMatrix, so
        ' they must stay after the line that sets it.
        Try
            ' The helper's active matrix affects only CreateCylinder and CreateTrapezoid. Each
            ' block resets it to a new Matrix4X4, so placement comes entirely from
            ' component.Transform; the Projection3d boxes are built without the helper.
            Dim geomHelper As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            Dim matrix, transMatrix, componentMatrix As Ingr.SP3D.Common.Middle.Matrix4X4
            Dim translationInput, eulerInput As Ingr.SP3D.Common.Middle.Vector

            Dim component As Ingr.SP3D.Common.Middle.Geometry3d
            Dim connectionPoint As Ingr.SP3D.Common.Middle.ControlPoint
            Dim positions, definitionPoints As Collection(Of Ingr.SP3D.Common.Middle.Position)
            Dim pointList As List(Of Ingr.SP3D.Common.Middle.Position)
            Dim bos As Ingr.SP3D.Common.Middle.BusinessObject

            'Construct the part occurrence outputs by starting with the physical aspect 
            matrix = New Ingr.SP3D.Common.Middle.Matrix4X4()
            transMatrix = New Ingr.SP3D.Common.Middle.Matrix4X4()
            componentMatrix = New Ingr.SP3D.Common.Middle.Matrix4X4()
            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            ' Zero translation and zero angles give the identity, so transMatrix * matrix leaves
            ' every bracket placement unchanged; it acts as the shared base frame for BracketBox1
            ' through Cylinder4.
            transMatrix = GetTransformationMatrix(translationInput, eulerInput)


            ' Each block builds its solid only when the extrusion length it uses is positive, so a
            ' zero or negative DimThk or DimW drops the matching outputs. The guard does not check
            ' the other dimensions that the profile uses.
            If DimThk.Value * 0.35 > 0 Then
                ' Lifting the plate by half of DimW*0.025 (0.00381 with defaults) puts its bottom
                ' face on Z = 0.
                translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimW.Value * 0.025 / 2)
                eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ' DimBrL - (DimBrL - DimL) reduces to DimL, so the half-span is (DimL +
                ' 2.1*DimW*0.025)/2, which is (0.3937 + 0.016002)/2 = 0.204851 with defaults. The
                ' profile is a rectangle in the YZ plane at X = 0, Y ±0.204851 by Z ±0.00381, and
                ' the first corner is repeated to close it.
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimBrL.Value - (DimBrL.Value - DimL.Value)) + ((DimW.Value * 0.025) * 2.1)) / 2), -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - (DimBrL.Value - DimL.Value)) + ((DimW.Value * 0.025) * 2.1)) / 2, -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - (DimBrL.Value - DimL.Value)) + ((DimW.Value * 0.025) * 2.1)) / 2, ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimBrL.Value - (DimBrL.Value - DimL.Value)) + ((DimW.Value * 0.025) * 2.1)) / 2), ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimBrL.Value - (DimBrL.Value - DimL.Value)) + ((DimW.Value * 0.025) * 2.1)) / 2), -((DimW.Value * 0.025) / 2), False))

                ' Projection3d sweeps the closed profile along +X by DimThk*0.35, which is 0.06223
                ' with defaults, so the box spans X from 0 to 0.06223; the final True requests a
                ' capped solid.
                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value * 0.35, True)

                ' The profile is built about the local origin and only then moved, so the
                ' translation can change without touching the corner coordinates.
                component.Transform(matrix)
                Me.SimplePhysical.Outputs("BracketBox1") = component
            End If
            If DimThk.Value * 0.35 > 0 Then
                ' This places the centre of the first inclined strip. With defaults DimBrL − DimL
                ' = 0.05461, so Y = 0.70711*0.05461/4 − 0.70711*0.00381 + 0.204851 ≈ 0.211811 and
                ' Z = 0.009654 + 0.002694 ≈ 0.012348, near the +Y end of BracketBox1.
                translationInput = New Ingr.SP3D.Common.Middle.Vector(0, (System.Math.Cos((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2) / 2 - (System.Math.Cos((0.7853981633974483)) * ((DimW.Value * 0.025) / 2)) + ((DimBrL.Value - (DimBrL.Value - DimL.Value)) + ((DimW.Value * 0.025) * 2.1)) / 2, (System.Math.Cos((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2) / 2 + (System.Math.Cos((0.7853981633974483)) * ((DimW.Value * 0.025) / 2)))
                ' 0.7853981633974483 is π/4, so the strip tilts 45 degrees about X. The sin and
                ' cos of that angle (both 0.70711) in the translation project the strip's
                ' half-length and half-thickness onto Y and Z.
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((0.7853981633974483), 0, 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ' The half-length is (DimBrL − DimL)/4, 0.0136525 with defaults, so the full strip
                ' is half the gap between DimBrL and DimL; its thickness is again DimW*0.025.
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - DimL.Value) / 2) / 2, -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - DimL.Value) / 2) / 2, ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), -((DimW.Value * 0.025) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value * 0.35, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("BracketBox2") = component
            End If
            ' This is the upright plate on the +Y side. X = DimThk*0.35/2 centres it on the base
            ' thickness, Y = DimBrL/2 − 0.00381 ≈ 0.220345 with defaults, and Z =
            ' 0.70711*0.05461/2 ≈ 0.019308. That Z is also the starting height of the stack that
            ' BracketBox6 and Cylinder1 continue.
            If DimW.Value * 0.4 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(DimThk.Value * 0.35 / 2, -((DimW.Value * 0.025) / 2) + DimBrL.Value / 2, (System.Math.Sin((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2))
                ' A −π/2 turn about Y maps local X onto +Z and local Z onto −X. The DimW*0.4
                ' extrusion (0.12192) therefore rises from Z ≈ 0.019308 to about 0.141228, and the
                ' profile's DimThk*0.35 side lies along X.
                eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, -(1.5707963267948966), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.025) / 2), -((DimThk.Value * 0.35) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimW.Value * 0.025) / 2), -((DimThk.Value * 0.35) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimW.Value * 0.025) / 2), (DimThk.Value * 0.35) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.025) / 2), (DimThk.Value * 0.35) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.025) / 2), -((DimThk.Value * 0.35) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimW.Value * 0.4, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("BracketBox3") = component
            End If
            ' The second inclined strip tilts −π/4 about X near the top of the +Y upright. With
            ' defaults its Y is again ≈ 0.211811, and Z = 0.009654 + 0.002694 + 0.019308 + 0.12192
            ' − 0.005388 ≈ 0.148188.
            If DimThk.Value * 0.35 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(0, System.Math.Cos((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2 / 2 + (System.Math.Cos((0.7853981633974483)) * ((DimW.Value * 0.025) / 2)) + ((DimBrL.Value - (DimBrL.Value - DimL.Value)) + ((DimW.Value * 0.025) * 2.1)) / 2 - (System.Math.Cos((0.7853981633974483)) * (DimW.Value * 0.025)), System.Math.Cos((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2 / 2 + (System.Math.Cos((0.7853981633974483)) * ((DimW.Value * 0.025) / 2)) + (System.Math.Sin((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2) + DimW.Value * 0.4 - (System.Math.Cos((0.7853981633974483)) * (DimW.Value * 0.025)))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((-0.7853981633974483), 0, 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - DimL.Value) / 2) / 2, -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - DimL.Value) / 2) / 2, ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), -((DimW.Value * 0.025) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value * 0.35, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("BracketBox4") = component
            End If
            ' Mirror of BracketBox2 on the −Y side: the whole Y term is negated, giving ≈
            ' −0.211811 with defaults. The added −π about Y reverses local X, so X is offset by a
            ' full DimThk*0.35 and the extrusion runs back to X = 0.
            If DimThk.Value * 0.35 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(DimThk.Value * 0.35, -(System.Math.Cos((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2 / 2 - (System.Math.Cos((0.7853981633974483)) * ((DimW.Value * 0.025) / 2)) + ((DimBrL.Value - (DimBrL.Value - DimL.Value)) + ((DimW.Value * 0.025) * 2.1)) / 2), System.Math.Cos((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2 / 2 + (System.Math.Cos((0.7853981633974483)) * ((DimW.Value * 0.025) / 2)))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((0.7853981633974483), -(3.141592653589793), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - DimL.Value) / 2) / 2, -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - DimL.Value) / 2) / 2, ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), -((DimW.Value * 0.025) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value * 0.35, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("BracketBox5") = component
            End If
            ' A short upright above the +Y plate. It starts DimW*0.045 above the plate top, at Z ≈
            ' 0.019308 + 0.12192 + 0.013716 = 0.154944 with defaults, and rises DimW*0.15
            ' (0.04572). Its Y centre is DimL/2 plus half its DimW*0.0265 thickness, so its inner
            ' face lies on Y = DimL/2.
            If DimW.Value * 0.15 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(DimThk.Value * 0.35 / 2, DimW.Value * 0.0265 / 2 + DimL.Value / 2, (System.Math.Sin((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2) + (DimW.Value * 0.4) + (DimW.Value * 0.045))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, -(1.5707963267948966), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.0265) / 2), -((DimThk.Value * 0.35) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimW.Value * 0.0265) / 2), -((DimThk.Value * 0.35) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimW.Value * 0.0265) / 2), (DimThk.Value * 0.35) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.0265) / 2), (DimThk.Value * 0.35) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.0265) / 2), -((DimThk.Value * 0.35) / 2), False))

                ' The extrusion along local X becomes vertical after the −π/2 turn about Y.
                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimW.Value * 0.15, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("BracketBox6") = component
            End If
            ' Mirror of BracketBox3 with the same profile, height and Z; its Y, DimW*0.025/2 −
            ' DimBrL/2, is the negative of BracketBox3's.
            If DimW.Value * 0.4 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(DimThk.Value * 0.35 / 2, DimW.Value * 0.025 / 2 - (DimBrL.Value / 2), (System.Math.Sin((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, -(1.5707963267948966), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.025) / 2), -((DimThk.Value * 0.35) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimW.Value * 0.025) / 2), -((DimThk.Value * 0.35) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimW.Value * 0.025) / 2), (DimThk.Value * 0.35) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.025) / 2), (DimThk.Value * 0.35) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.025) / 2), -((DimThk.Value * 0.35) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimW.Value * 0.4, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("BracketBox7") = component
            End If
            ' Mirror of BracketBox4 on the −Y side. It combines the −π/4 tilt with the −π turn
            ' about Y and the full DimThk*0.35 X offset used by BracketBox5, and its Z matches
            ' BracketBox4's.
            If DimThk.Value * 0.35 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(DimThk.Value * 0.35, -(System.Math.Cos((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2 / 2 + (System.Math.Cos((0.7853981633974483)) * ((DimW.Value * 0.025) / 2)) + ((DimBrL.Value - (DimBrL.Value - DimL.Value)) + ((DimW.Value * 0.025) * 2.1)) / 2 - (System.Math.Cos((0.7853981633974483)) * (DimW.Value * 0.025))), System.Math.Cos((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2 / 2 + (System.Math.Cos((0.7853981633974483)) * ((DimW.Value * 0.025) / 2)) + (System.Math.Sin((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2) + DimW.Value * 0.4 - (System.Math.Cos((0.7853981633974483)) * (DimW.Value * 0.025)))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((-0.7853981633974483), -(3.141592653589793), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - DimL.Value) / 2) / 2, -((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimBrL.Value - DimL.Value) / 2) / 2, ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), ((DimW.Value * 0.025) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimBrL.Value - DimL.Value) / 2 / 2), -((DimW.Value * 0.025) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value * 0.35, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("BracketBox8") = component
            End If
            ' Mirror of BracketBox6 at Y = −(DimW*0.0265/2) − DimL/2, so its inner face lies on Y
            ' = −DimL/2.
            If DimW.Value * 0.15 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(DimThk.Value * 0.35 / 2, -(DimW.Value * 0.0265 / 2) - (DimL.Value / 2), (System.Math.Sin((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2) + (DimW.Value * 0.4) + (DimW.Value * 0.045))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, -(1.5707963267948966), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.0265) / 2), -((DimThk.Value * 0.35) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimW.Value * 0.0265) / 2), -((DimThk.Value * 0.35) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimW.Value * 0.0265) / 2), (DimThk.Value * 0.35) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.0265) / 2), (DimThk.Value * 0.35) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimW.Value * 0.0265) / 2), -((DimThk.Value * 0.35) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimW.Value * 0.15, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("BracketBox9") = component
            End If
            ' A pin on the +Y side at Y = DimL/2, at the top of BracketBox6, where Z ≈ 0.200664
            ' with defaults. Its radius is half the base thickness (0.031115) and its length is
            ' DimW*0.0265, matching BracketBox6's thickness.
            If DimW.Value * 0.0265 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(DimThk.Value * 0.35 / 2, DimL.Value / 2, (System.Math.Sin((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2) + (DimW.Value * 0.4) + (DimW.Value * 0.045) + (DimW.Value * 0.15))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, (1.5707963267948966))

                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                component = geomHelper.CreateCylinder(OccurrenceConnection, (DimThk.Value * 0.35 / 2), DimW.Value * 0.0265)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("Cylinder1") = component
            End If
            ' The same pin at Y = −DimL/2, with a −π turn about Y added to Cylinder1's
            ' orientation.
            If DimW.Value * 0.0265 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(DimThk.Value * 0.35 / 2, -(DimL.Value / 2), (System.Math.Sin((0.7853981633974483)) * (DimBrL.Value - DimL.Value) / 2) + (DimW.Value * 0.4) + (DimW.Value * 0.045) + (DimW.Value * 0.15))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, -(3.141592653589793), (1.5707963267948966))

                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                component = geomHelper.CreateCylinder(OccurrenceConnection, (DimThk.Value * 0.35 / 2), DimW.Value * 0.0265)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("Cylinder2") = component
            End If
            ' A bolt at Y = +DimBoltDist/2 (0.060325 with defaults), with radius DimBoltDia/2
            ' (0.006985) and length DimW*0.025, the base plate thickness. Its guard tests that
            ' length, not the bolt inputs.
            If DimW.Value * 0.025 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector((DimThk.Value * 0.35) / 2, (DimBoltDist.Value) / 2, (0))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), -(1.5707963267948966), 0)

                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                component = geomHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value / 2), DimW.Value * 0.025)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("Cylinder3") = component
            End If
            ' The matching bolt at Y = −DimBoltDist/2, so the two bolt centres are DimBoltDist
            ' apart.
            If DimW.Value * 0.025 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector((DimThk.Value * 0.35) / 2, -((DimBoltDist.Value) / 2), (0))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), -(1.5707963267948966), 0)

                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = transMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                component = geomHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value / 2), DimW.Value * 0.025)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("Cylinder4") = component
            End If
            ' The frame shared by the second group lifts by DimW*0.6 (0.18288 with defaults) and
            ' turns by −DimRotAngle about Y. Every piece after this line is composed as
            ' componentMatrix * matrix, so they all move together when DimRotAngle changes while
            ' the bracket pieces stay fixed.
            translationInput = New Ingr.SP3D.Common.Middle.Vector((0), (0), (DimW.Value * 0.6))
            eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), -DimRotAngle.Value, 0)
            componentMatrix = GetTransformationMatrix(translationInput, eulerInput)
            ' A plate DimL by DimW, DimThk*0.05 thick (0.00889 with defaults), set back along −X
            ' by DimThk*0.2 and raised DimW*0.25 within the group.
            If DimThk.Value * 0.05 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(-(DimThk.Value * 0.2), (0), (DimW.Value * 0.25))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), (0), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = componentMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimL.Value / 2), -(DimW.Value / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimL.Value / 2), -(DimW.Value / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimL.Value / 2), (DimW.Value / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimL.Value / 2), (DimW.Value / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimL.Value / 2), -(DimW.Value / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), (DimThk.Value * 0.05), True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("Box1") = component
            End If
            ' A core block DimL long, half DimW tall and a full DimThk deep, at the same
            ' −DimThk*0.2 setback as Box1 but at the group's origin height. Because every DimThk
            ' guard uses a positive fraction, each one is equivalent to this plain DimThk > 0
            ' test.
            If DimThk.Value > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(-(DimThk.Value * 0.2), (0), (0))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), (0), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = componentMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimL.Value / 2), -((DimW.Value * 0.5) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimL.Value / 2), -((DimW.Value * 0.5) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimL.Value / 2), (DimW.Value * 0.5 / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimL.Value / 2), (DimW.Value * 0.5) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -(DimL.Value / 2), -((DimW.Value * 0.5) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("Box2") = component
            End If
            ' A thin strip 0.9*DimL by 0.012*DimW and DimThk*0.4 deep, set back DimThk*0.6 and
            ' raised DimW*0.694 within the group.
            If DimThk.Value * 0.4 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(-(DimThk.Value * 0.6), (0), (DimW.Value * 0.694))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), (0), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = componentMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimL.Value * 0.9) / 2), -((DimW.Value * 0.012) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimL.Value * 0.9 / 2), -((DimW.Value * 0.012) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimL.Value * 0.9 / 2), (DimW.Value * 0.012 / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimL.Value * 0.9) / 2), (DimW.Value * 0.012) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimL.Value * 0.9) / 2), -((DimW.Value * 0.012) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), (DimThk.Value * 0.4), True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("Box3") = component
            End If
            ' A panel 0.865*DimL by 0.86*DimW and DimThk*0.15 deep, set back DimThk*0.35 at the
            ' same DimW*0.25 height as Box1.
            If DimThk.Value * 0.15 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(-(DimThk.Value * 0.35), (0), (DimW.Value * 0.25))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), (0), 0)
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = componentMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimL.Value * 0.865) / 2), -((DimW.Value * 0.86) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimL.Value * 0.865 / 2), -((DimW.Value * 0.86) / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimL.Value * 0.865 / 2), (DimW.Value * 0.86 / 2), False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimL.Value * 0.865) / 2), (DimW.Value * 0.86) / 2, False))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -((DimL.Value * 0.865) / 2), -((DimW.Value * 0.86) / 2), False))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), (DimThk.Value * 0.15), True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("Box4") = component
            End If
            ' A triangular prism at Y = DimL*0.4405, X = −DimThk*0.3333 and Z = DimW*0.61, turned
            ' −π/4 about X and π/2 about Z, and extruded DimW*0.012, the same as Box3's height.
            If DimW.Value * 0.012 > 0 Then
                translationInput = New Ingr.SP3D.Common.Middle.Vector(-(DimThk.Value * 0.3333), DimL.Value * 0.4405, (DimW.Value * 0.61))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((-0.7853981633974483), 0, (1.5707963267948966))
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = componentMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' Take a = DimThk*0.4. For any positive DimThk, (2a²)^0.5/(2a) is √2/2, so the
                ' Asin gives π/4 and the Sin term is 0.70711. The vertices are (0.2357a, ±0.7071a)
                ' and (−0.4714a, 0). That is a right isosceles triangle with legs a and its right
                ' angle at the last vertex, centred on the local origin; a = 0.07112 with
                ' defaults.
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.3333333333333333 * System.Math.Sin(1.5707963267948966 - System.Math.Asin((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / (2 * DimThk.Value * 0.4))) * DimThk.Value * 0.4, -((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5) / 2))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.3333333333333333 * System.Math.Sin(1.5707963267948966 - System.Math.Asin((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / (2 * DimThk.Value * 0.4))) * DimThk.Value * 0.4, (2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / 2))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.6666666666666666 * System.Math.Sin(1.5707963267948966 - System.Math.Asin((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / (2 * DimThk.Value * 0.4))) * DimThk.Value * 0.4, 0))
                ' Repeating the first vertex closes the triangle before extrusion.
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.3333333333333333 * System.Math.Sin(1.5707963267948966 - System.Math.Asin((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / (2 * DimThk.Value * 0.4))) * DimThk.Value * 0.4, -((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5) / 2))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimW.Value * 0.012, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("TriangularSolid1") = component
            End If
            If DimW.Value * 0.012 > 0 Then
                ' The twin of TriangularSolid1, with the same size and orientation, at Y =
                ' −DimL*0.45; TriangularSolid1 uses +DimL*0.4405.
                translationInput = New Ingr.SP3D.Common.Middle.Vector(-(DimThk.Value * 0.3333), -(DimL.Value * 0.45), (DimW.Value * 0.61))
                eulerInput = New Ingr.SP3D.Common.Middle.Vector((-0.7853981633974483), (0), (1.5707963267948966))
                matrix = GetTransformationMatrix(translationInput, eulerInput)
                matrix = componentMatrix * matrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                positions = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.3333333333333333 * System.Math.Sin(1.5707963267948966 - System.Math.Asin((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / (2 * DimThk.Value * 0.4))) * DimThk.Value * 0.4, -((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5) / 2))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.3333333333333333 * System.Math.Sin(1.5707963267948966 - System.Math.Asin((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / (2 * DimThk.Value * 0.4))) * DimThk.Value * 0.4, (2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / 2))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.6666666666666666 * System.Math.Sin(1.5707963267948966 - System.Math.Asin((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / (2 * DimThk.Value * 0.4))) * DimThk.Value * 0.4, 0))
                positions.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.3333333333333333 * System.Math.Sin(1.5707963267948966 - System.Math.Asin((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5 / (2 * DimThk.Value * 0.4))) * DimThk.Value * 0.4, -((2 * (DimThk.Value * 0.4) * (DimThk.Value * 0.4)) ^ 0.5) / 2))

                component = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimW.Value * 0.012, True)

                component.Transform(matrix)
                Me.SimplePhysical.Outputs("TriangularSolid2") = component
            End If

            Dim Enabled As Boolean = True

            'LED Frame (box)
            translationInput = New Ingr.SP3D.Common.Middle.Vector(-(DimThk.Value * 0.15), 0, DimW.Value * 0.25)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            ' This frame piece is set back DimThk*0.15 and raised DimW*0.25 within the group, and
            ' is composed with componentMatrix like the other group pieces.
            matrix = GetTransformationMatrix(translationInput, eulerInput)
            matrix = componentMatrix * matrix

            geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

            ' This output has no guard, so it is created for every input set. The trapezoid is
            ' built from DimL, DimW, DimL and DimW*0.9, with height DimThk*0.35.
            component = geomHelper.CreateTrapezoid(OccurrenceConnection, DimL.Value, DimW.Value, DimL.Value, DimW.Value * 0.9, DimThk.Value * 0.35, True)

            ' The fixed matrix's axis blocks read (0,1,0), (0,0,1) and (1,0,0). In
            ' GetTransformationMatrix's layout that sends local X to Y, Y to Z and Z to X, cycling
            ' the helper's axes before placement.
            component.Transform(matrix * New Ingr.SP3D.Common.Middle.Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            Me.SimplePhysical.Outputs("TruncatedRectangularPrism1") = component

            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translationInput, eulerInput)
            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimW.Value * 0.6)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), -DimRotAngle.Value, 0)
            componentMatrix = GetTransformationMatrix(translationInput, eulerInput)

            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translationInput, eulerInput)
            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimW.Value * 0.6)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), -DimRotAngle.Value, 0)
            componentMatrix = GetTransformationMatrix(translationInput, eulerInput)

            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translationInput, eulerInput)
            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimW.Value * 0.6)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), -DimRotAngle.Value, 0)
            componentMatrix = GetTransformationMatrix(translationInput, eulerInput)

            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translationInput, eulerInput)
            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimW.Value * 0.6)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), -DimRotAngle.Value, 0)
            componentMatrix = GetTransformationMatrix(translationInput, eulerInput)

            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translationInput, eulerInput)
            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimW.Value * 0.6)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), -DimRotAngle.Value, 0)
            componentMatrix = GetTransformationMatrix(translationInput, eulerInput)

            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            transMatrix = GetTransformationMatrix(translationInput, eulerInput)
            translationInput = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimW.Value * 0.6)
            eulerInput = New Ingr.SP3D.Common.Middle.Vector((0), -DimRotAngle.Value, 0)
            componentMatrix = GetTransformationMatrix(translationInput, eulerInput)

        Catch ex As Exception
            ' Rethrows with the original stack trace, so any failure while building a piece ends
            ' ConstructOutputs and reaches the caller; outputs assigned before the failure are not
            ' undone here.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Override of evaluate assembly - the assembly datum point is set, and custom weight CG is called.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        Try
            'Setting a reference to the assembly instance
            _equipment = DirectCast(Me.Occurrence, Equipment)

            'Set the assembly datum point
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                ' There are three cases. With no output yet, the datum point is created. An
                ' existing point not under user control is re-placed. A point under user control
                ' is left as it is. The whole block is skipped once the user has deleted the
                ' point.
                If Me.DatumPoint1.Output Is Nothing Then
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                    EvaluateDatumPoint1(Me.DatumPoint1.Output)
                End If
                ' Independent deletion is allowed exactly when the user controls the point's
                ' behaviour, and this is recomputed on every evaluation.
                Me.DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'Call the custom weight CG
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            ' Same rethrow: a failed cast or datum update reaches the caller as it is.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Create the symbol assembly datum point
    ''' </summary>
    ''' <returns> The datum point as a generic shape </returns>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject

        'Calculate the datum point position relative to equipment coordinate system
        Dim datumPointPosition As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)

        'Create the shape with "NoDirection" option for the allowable axis direction
        Dim datumPointObject As Ingr.SP3D.Equipment.Middle.GenericShape = Me.CreateDatumShape("DatumPoint1", _
                                    Ingr.SP3D.Common.Middle.AspectID.AllAspects, _
                                    Ingr.SP3D.Equipment.Middle.Services.AxisDirection.NoDirection, _
                                    datumPointPosition, False)

        ' The GenericShape is returned as a BusinessObject so that EvaluateAssembly can store it
        ' in DatumPoint1.Output.
        Dim retDatumPoint As Ingr.SP3D.Common.Middle.BusinessObject = datumPointObject

        ' The new shape is positioned by the same routine used on later evaluations, so creation
        ' and update place it identically.
        EvaluateDatumPoint1(retDatumPoint)

        Return retDatumPoint
    End Function
    ''' <summary>
    ''' Set the newly created datum point position
    ''' </summary>
    ''' <param name="businessObject"></param>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)

        ' This is a narrowing conversion from BusinessObject to GenericShape; an object of any
        ' other type fails here at run time.
        Dim datumPointObject As Ingr.SP3D.Equipment.Middle.GenericShape = businessObject
        ' The datum point is kept at the origin of the parent equipment's coordinate system, the
        ' same position used when it was created.
        Dim datumPointPosition As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)

        'Set the position of the datum point
        Me.SetChildPositonRelativeToParent(datumPointObject, datumPointPosition)
    End Sub

    ''' <summary>
    ''' Wraps Math.Atan, which returns radians in the open range (−π/2, π/2); for example ArcTan(1)
    ''' is π/4.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function

    ''' <summary>
    ''' This is the ICustomWeightCG entry point; EvaluateAssembly calls it last, passing Occurrence,
    ''' after the datum point has been handled.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
