' Builds the 3D symbol of an equipment item: an enclosure of two stacked boxes and a trapezoid
' running along negative X, four fixing groups (a small block plus cylinders) at ±YY/2 along Y,
' and one datum point at the origin. ConstructOutputs turns the catalog dimension inputs into
' named outputs of the physical aspect. Each shape is modelled at the origin and then placed by a
' matrix from GetTransformationMatrix (Euler angles to quaternion to 4x4 with translation),
' combined with a group matrix. EvaluateAssembly runs on its own path. It creates the datum
' output, or re-places it, unless the user deleted it or controls it. A shape whose guarding
' dimension is not positive is left out.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' VariableOutputs pairs with the guarded blocks in ConstructOutputs, so an instance may produce
''' only some of the named outputs.
''' </summary>
<CacheOption(CacheOptionType.NonCached), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class EJB_D
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the occurrence cast to Equipment; EvaluateAssembly sets it again on every call.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' The number in each input attribute gives its position in the input list. The catalog part
    ''' comes first and the dimensions follow as 2 to 8.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' The last attribute argument is the default value. With the defaults (AA 0.21193125, BB
    ''' 0.26273125, XX 0.155575, YY 0.127, ZZ 0.180975, WW 0.22225, bolt 0.0111125), the worked
    ''' numbers in ConstructOutputs are traced.
    ''' </summary>
    <InputDouble(2, "DimAA", "AA", 0.21193125)>
    Public DimAA As InputDouble
    <InputDouble(3, "DimBB", "BB", 0.26273125)>
    Public DimBB As InputDouble
    ''' <summary>
    ''' Only the bolt-sized cylinders (Cylinder3 and Cylinder4 of the Fix1 and Fix2 groups,
    ''' Cylinder3 of the Fix3 and Fix4 groups) use half of this value as a size; no other shape
    ''' reads it.
    ''' </summary>
    <InputDouble(4, "DimBoltDia", "Bolt Mtg. hole", 0.0111125)>
    Public DimBoltDia As InputDouble
    <InputDouble(5, "DimWW", "WW", 0.22225)>
    Public DimWW As InputDouble
    <InputDouble(6, "DimXX", "XX", 0.155575)>
    Public DimXX As InputDouble
    <InputDouble(7, "DimYY", "YY", 0.127)>
    Public DimYY As InputDouble
    <InputDouble(8, "DimZZ", "ZZ", 0.180975)>
    Public DimZZ As InputDouble

    ''' <summary>
    ''' The output name here must match the name passed to CreateDatumShape in CreateDatumPoint1,
    ''' because both refer to the same datum shape.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE")>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Every solid built in ConstructOutputs is stored in this aspect's Outputs, keyed by a unique
    ''' string name. Reusing a name would replace the earlier shape.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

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

        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            'if termination class is socket weld then set seating depth = socket depth and seating projection = socket offset
            If (pipePortDef.TerminationClass = 5) Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            FlowDirection = CInt(pipePortDef.FlowDirection)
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
    ''' Converts Euler angles in radians (X, Y and Z components of eulerAngles) into a quaternion,
    ''' expands it into a rotation block, and appends the translation. Zero angles give the identity
    ''' rotation. For example, with angles (0,0,0): ch=ca=cb=1 and sh=sa=sb=0, so quaternionZ=1 and
    ''' the rest are 0, which gives a diagonal of 1,1,1.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        ' Each angle is halved, as the quaternion form requires: Y feeds the h terms, Z the a
        ' terms and X the b terms.
        Dim sh As Double = Math.Sin(eulerAngles.Y / 2)
        Dim ch As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sa As Double = Math.Sin(eulerAngles.Z / 2)
        Dim ca As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sb As Double = Math.Sin(eulerAngles.X / 2)
        Dim cb As Double = Math.Cos(eulerAngles.X / 2)
        ' The shared products chca and shsa are reused by several quaternion components so they
        ' are computed once.
        Dim chca As Double = ch * ca
        Dim shsa As Double = sh * sa
        ' In the matrix terms below, quaternionZ acts as the scalar part (it appears with a plus
        ' sign in all three diagonal entries), and W, X, Y act as the vector part.
        Dim quaternionW As Double = (sb * chca) - (cb * shsa)
        Dim quaternionX As Double = (cb * sh * ca) + (sb * ch * sa)
        Dim quaternionY As Double = (cb * ch * sa) - (sb * sh * ca)
        Dim quaternionZ As Double = (cb * chca) + (sb * shsa)

        ' Trace for the (0, π, 0) orientation used by most shapes: sh=1, ch=0, sa=0, ca=1, sb=0,
        ' cb=1. That gives quaternionX=1 and the others 0, so the diagonal becomes -1, 1, -1, a
        ' half turn about Y that negates X and Z.
        Dim m As New Matrix4X4()
        ' Indices 0 to 2, 4 to 6 and 8 to 10 hold the 3x3 rotation. For (0, π/2, 0) these give
        ' index 2 = -1 and index 8 = 1 with a zero diagonal except index 5, a quarter turn about
        ' Y.
        m.SetIndexValue(0, quaternionZ * quaternionZ + quaternionW * quaternionW - quaternionX * quaternionX - quaternionY * quaternionY)
        m.SetIndexValue(1, 2.0 * quaternionW * quaternionX + 2.0 * quaternionZ * quaternionY)
        m.SetIndexValue(2, 2.0 * quaternionW * quaternionY - 2.0 * quaternionZ * quaternionX)
        ' Indices 3, 7 and 11 are zero and index 15 is 1, so the matrix stays affine. Transforming
        ' a shape rotates it about the origin and then shifts it by the translation.
        m.SetIndexValue(3, 0.0)
        m.SetIndexValue(4, 2.0 * quaternionW * quaternionX - 2.0 * quaternionZ * quaternionY)
        m.SetIndexValue(5, quaternionZ * quaternionZ - quaternionW * quaternionW + quaternionX * quaternionX - quaternionY * quaternionY)
        m.SetIndexValue(6, 2.0 * quaternionX * quaternionY + 2.0 * quaternionZ * quaternionW)
        m.SetIndexValue(7, 0.0)
        m.SetIndexValue(8, 2.0 * quaternionW * quaternionY + 2.0 * quaternionZ * quaternionX)
        m.SetIndexValue(9, 2.0 * quaternionX * quaternionY - 2.0 * quaternionZ * quaternionW)
        m.SetIndexValue(10, quaternionZ * quaternionZ - quaternionW * quaternionW - quaternionX * quaternionX + quaternionY * quaternionY)
        m.SetIndexValue(11, 0.0)
        ' Translation goes in indices 12 to 14. The rotation does not change the translation
        ' vector itself.
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)
        m.SetIndexValue(15, 1.0)
        Return m
    End Function

    ' ----------------------------------------------------------------------
    'Override ConstructOutputs to create the physical aspect outputs.
    ' ----------------------------------------------------------------------
    Protected Overrides Sub ConstructOutputs()
        ' Every shape below follows the same steps: build it at the origin, get a local matrix
        ' from GetTransformationMatrix, combine it with its group matrix, transform the shape,
        ' then store it under its output name.
        Try
            ' Use this helper object to access geometry functions.
            Dim SymbolGeometryHelper As New SymbolGeometryHelper()

            ' tMatrix1 is scratch, rebuilt for each shape. tMatrix2 is the enclosure's group
            ' matrix. tMatrix3 to tMatrix6 are the group matrices of the four fixing groups.
            Dim tMatrix1 As New Matrix4X4()
            Dim tMatrix2 As New Matrix4X4()
            Dim tMatrix3 As New Matrix4X4()
            Dim tMatrix4 As New Matrix4X4()
            Dim tMatrix5 As New Matrix4X4()
            Dim tMatrix6 As New Matrix4X4()

            ' Zero translation and zero angles make tMatrix2 the identity (see the trace in
            ' GetTransformationMatrix), so tMatrix2 * tMatrix1 below equals tMatrix1.
            Dim translationVector As New Vector(0, 0, 0)
            Dim orientationVector As New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(translationVector, orientationVector)
            ' The guard passes only when XX is positive. Zero or negative XX skips EnclosureBox1
            ' entirely rather than making a zero-length solid.
            If (DimXX.Value * 0.2 > 0) Then
                ' The half turn about Y negates X, so a profile extruded toward +X from 0 to
                ' 0.2·XX ends up between -0.7·XX and -0.9·XX. With the defaults that is -0.1089 to
                ' -0.1400.
                translationVector = New Vector(-(DimXX.Value * 0.7), 0, 0)
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix2 * tMatrix1
                ' The helper's active matrix is reset to a new Matrix4X4 before every shape.
                ' Placement therefore comes only from the explicit Transform call, and nothing
                ' carries over from the previous shape.
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' This is a closed rectangle of BB by AA in the YZ plane at x = 0, centred on the
                ' origin. With the defaults it is 0.2627 by 0.2119.
                Dim positions As New Collection(Of Position)()
                positions.Add(New Position(0, -DimBB.Value / 2, -DimAA.Value / 2, False))
                positions.Add(New Position(0, DimBB.Value / 2, -DimAA.Value / 2, False))
                positions.Add(New Position(0, DimBB.Value / 2, DimAA.Value / 2, False))
                positions.Add(New Position(0, -DimBB.Value / 2, DimAA.Value / 2, False))
                ' The fifth point repeats the first, which closes the outline for the projection.
                positions.Add(New Position(0, -DimBB.Value / 2, -DimAA.Value / 2, False))

                Dim lineString As New LineString3d(positions)
                ' The rectangle is extruded along +X by 0.2·XX, which is 0.0311 with the defaults.
                Dim geometry3d As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimXX.Value * 0.2, True)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("EnclosureBox1") = geometry3d
            End If
            ' Same XX-positive rule as the first box. The 0.65 factor does not change when the
            ' guard passes.
            If (DimXX.Value * 0.65 > 0) Then
                ' The shift is -0.05·XX after the half turn, so the 0.65·XX extrusion spans
                ' -0.05·XX to -0.70·XX. It ends exactly where EnclosureBox1 begins. With the
                ' defaults that is -0.0078 to -0.1089.
                translationVector = New Vector(-(DimXX.Value * 0.1) / 2, 0, 0)
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix2 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions As New Collection(Of Position)()
                ' The profile is 80 percent of BB by AA, 0.2102 by 0.1695 with the defaults. This
                ' inner box is narrower than EnclosureBox1.
                positions.Add(New Position(0, -((DimBB.Value * 0.8) / 2), -((DimAA.Value * 0.8) / 2), False))
                positions.Add(New Position(0, (DimBB.Value * 0.8) / 2, -((DimAA.Value * 0.8) / 2), False))
                positions.Add(New Position(0, (DimBB.Value * 0.8) / 2, (DimAA.Value * 0.8) / 2, False))
                positions.Add(New Position(0, -((DimBB.Value * 0.8) / 2), (DimAA.Value * 0.8) / 2, False))
                positions.Add(New Position(0, -((DimBB.Value * 0.8) / 2), -((DimAA.Value * 0.8) / 2), False))

                Dim lineString As New LineString3d(positions)
                ' The extrusion length is 0.65·XX, which is 0.1011 with the defaults.
                Dim geometry3d As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimXX.Value * 0.65, True)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("EnclosureBox2") = geometry3d
            End If
            Dim LUG_1_Z As Boolean = 1
            ' The shift is 0.1·XX - XX = -0.9·XX, which places the trapezoid at the far end of
            ' EnclosureBox1 (-0.1400 with the defaults). Unlike the boxes, this output has no
            ' guard.
            translationVector = New Vector((DimXX.Value * 0.1) - DimXX.Value, 0, 0)
            orientationVector = New Vector(0, Math.PI, 0)
            tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
            tMatrix1 = tMatrix2 * tMatrix1
            SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
            ' The helper receives the 0.8-scaled BB and AA sizes, the 0.75-scaled sizes and a
            ' depth of 0.1·XX. With the defaults these are 0.2102/0.1695, 0.1970/0.1589 and
            ' 0.0156.
            Dim geom3d_EnclosurePrism1 As Geometry3d = SymbolGeometryHelper.CreateTrapezoid(Me.OccurrenceConnection, DimBB.Value * 0.8, DimAA.Value * 0.8, DimBB.Value * 0.75, DimAA.Value * 0.75, DimXX.Value * 0.1, True)
            ' The constant matrix is a pure axis permutation: each row and column holds a single 1
            ' and there is no translation. It swaps the helper's axes before the placement and
            ' adds no scaling or shift.
            geom3d_EnclosurePrism1.Transform(tMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            ' Outputs are managed through the aspect object.
            SimplePhysical.Outputs("EnclosurePrism1") = geom3d_EnclosurePrism1

            ' The first fixing group sits at y = -YY/2 (-0.0635 with the defaults). Its block and
            ' cylinders are built in local coordinates and then moved by tMatrix3.
            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(translationVector, orientationVector)

            ' The block is guarded on AA being positive. The cylinders that follow are guarded on
            ' XX instead.
            If (DimAA.Value * 0.2 > 0) Then
                ' The centre z is WW - 0.5·AA - 0.05·AA, which is 0.1057 with the defaults. The x
                ' offset of -0.025·XX is a quarter of the 0.1·XX enclosure-prism depth.
                translationVector = New Vector(-(DimXX.Value * 0.1) / 4, 0, -DimAA.Value * 0.5 + DimWW.Value - (DimAA.Value * 0.1) / 2)
                ' The quarter turn about Y moves the 0.2·AA extrusion from the X direction onto
                ' the Z axis.
                orientationVector = New Vector(0, Math.PI / 2, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix3 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim positions As New Collection(Of Position)()
                ' The profile is 0.1·AA by 0.05·XX, because each half-size is (0.1·XX)/2/2. With
                ' the defaults that is 0.0212 by 0.0078.
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), -(((DimXX.Value * 0.1) / 2) / 2), False))
                positions.Add(New Position(0, (DimAA.Value * 0.1) / 2, -(((DimXX.Value * 0.1) / 2) / 2), False))
                positions.Add(New Position(0, (DimAA.Value * 0.1) / 2, ((DimXX.Value * 0.1) / 2) / 2, False))
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), ((DimXX.Value * 0.1) / 2) / 2, False))
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), -(((DimXX.Value * 0.1) / 2) / 2), False))

                Dim lineString As New LineString3d(positions)
                ' The 0.2·AA extrusion is 0.0424 with the defaults.
                Dim geometry3d As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimAA.Value * 0.2, True)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix1Box1") = geometry3d
            End If
            ' (DimXX*0.1)/2 > 0 holds exactly when XX > 0. Only XX is tested; the AA-based or
            ' bolt-based size goes to the helper as given.
            If (DimXX.Value * 0.1 / 2 > 0) Then
                ' This z is the same as the block centre, WW - 0.55·AA (0.1057 with the defaults),
                ' so this cylinder sits on the block. Its sizes are 0.05·AA and 0.05·XX (0.0106
                ' and 0.0078 with the defaults).
                translationVector = New Vector(0, 0, -(DimAA.Value * 0.1) / 2 - (DimAA.Value * 0.5) + DimWW.Value)
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix3 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                ' Only the z shift and the half turn place the cylinder; x and y come from
                ' tMatrix3 alone.
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimAA.Value * 0.1) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix1Cylinder1") = geometry3d
            End If

            If (DimXX.Value * 0.1 / 2 > 0) Then
                ' The second cylinder sits at z = 0.3·AA, which is 0.0636 with the defaults, with
                ' the same sizes as the first.
                translationVector = New Vector(0, 0, DimAA.Value * 0.3)
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix3 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimAA.Value * 0.1) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix1Cylinder2") = geometry3d
            End If

            ' Cylinder3 uses the same z = 0.3·AA as Cylinder2 but is sized from half the bolt
            ' diameter (0.0056 with the defaults), so the two overlap in position.
            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, (DimAA.Value * 0.3))
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix3 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimBoltDia.Value) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix1Cylinder3") = geometry3d
            End If

            ' Cylinder4 is bolt-sized and sits at z = 0.5·ZZ, which is 0.0905 with the defaults.
            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, (DimZZ.Value * 0.5))
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix3 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimBoltDia.Value) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix1Cylinder4") = geometry3d
            End If

            ' The second fixing group repeats the first group's local geometry unchanged, mirrored
            ' to y = +YY/2 (+0.0635) through tMatrix4. Changing one group's offsets does not
            ' update the other.
            translationVector = New Vector(0, (DimYY.Value * 0.5), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix4 = GetTransformationMatrix(translationVector, orientationVector)
            ' Same block as Fix1Box1, same AA guard and same local matrix. Only the group matrix
            ' differs.
            If (DimAA.Value * 0.2 > 0) Then
                translationVector = New Vector(-(DimXX.Value * 0.1) / 4, 0, -DimAA.Value * 0.5 + DimWW.Value - (DimAA.Value * 0.1) / 2)
                orientationVector = New Vector(0, Math.PI / 2, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix4 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim positions As New Collection(Of Position)()
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), -(((DimXX.Value * 0.1) / 2) / 2), False))
                positions.Add(New Position(0, (DimAA.Value * 0.1) / 2, -(((DimXX.Value * 0.1) / 2) / 2), False))
                positions.Add(New Position(0, (DimAA.Value * 0.1) / 2, ((DimXX.Value * 0.1) / 2) / 2, False))
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), ((DimXX.Value * 0.1) / 2) / 2, False))
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), -(((DimXX.Value * 0.1) / 2) / 2), False))

                Dim lineString As New LineString3d(positions)
                Dim geometry3d As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimAA.Value * 0.2, True)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix2Box1") = geometry3d
            End If

            ' Same sizes and z positions as the first group's cylinders, in the same order: two
            ' AA-sized cylinders, then two bolt-sized ones at 0.3·AA and 0.5·ZZ.
            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, -(DimAA.Value * 0.1) / 2 - (DimAA.Value * 0.5) + DimWW.Value)
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix4 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimAA.Value * 0.1) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix2Cylinder1") = geometry3d
            End If

            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, (DimAA.Value * 0.3))
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix4 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimAA.Value * 0.1) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix2Cylinder2") = geometry3d
            End If

            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, (DimAA.Value * 0.3))
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix4 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimBoltDia.Value) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix2Cylinder3") = geometry3d
            End If

            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, (DimZZ.Value * 0.5))
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix4 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimBoltDia.Value) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix2Cylinder4") = geometry3d
            End If


            ' tMatrix5 gives the same -YY/2 shift as tMatrix3. The third group differs from the
            ' first only in its z positions, which sit on the negative-Z side.
            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix5 = GetTransformationMatrix(translationVector, orientationVector)
            ' The block centre moves to z = -0.3·AA + 0.05·AA = -0.25·AA, which is -0.0530 with
            ' the defaults.
            If (DimAA.Value * 0.2 > 0) Then
                translationVector = New Vector(-(DimXX.Value * 0.1) / 4, 0, -DimAA.Value * 0.3 + (DimAA.Value * 0.05))
                orientationVector = New Vector(0, Math.PI / 2, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix5 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim positions As New Collection(Of Position)()
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), -(((DimXX.Value * 0.1) / 2) / 2), False))
                positions.Add(New Position(0, (DimAA.Value * 0.1) / 2, -(((DimXX.Value * 0.1) / 2) / 2), False))
                positions.Add(New Position(0, (DimAA.Value * 0.1) / 2, ((DimXX.Value * 0.1) / 2) / 2, False))
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), ((DimXX.Value * 0.1) / 2) / 2, False))
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), -(((DimXX.Value * 0.1) / 2) / 2), False))

                Dim lineString As New LineString3d(positions)
                Dim geometry3d As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimAA.Value * 0.2, True)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix3Box1") = geometry3d
            End If

            ' The first cylinder sits at the block centre, -0.25·AA.
            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, -DimAA.Value * 0.3 + (DimAA.Value * 0.05))
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix5 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimAA.Value * 0.1) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix3Cylinder1") = geometry3d
            End If

            ' The second cylinder sits at z = -0.45·AA, which is -0.0954 with the defaults. The
            ' third and fourth groups have three cylinders each, not four.
            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, -DimAA.Value * 0.45)
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix5 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimAA.Value * 0.1) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix3Cylinder2") = geometry3d
            End If

            ' The bolt-sized cylinder sits at z = -0.5·ZZ, which is -0.0905 with the defaults. It
            ' mirrors Cylinder4 of the first two groups across the XY plane.
            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, -(DimZZ.Value * 0.5))
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix5 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimBoltDia.Value) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix3Cylinder3") = geometry3d
            End If

            ' The fourth group copies the third group's local geometry at y = +YY/2 through
            ' tMatrix6.
            translationVector = New Vector(0, (DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix6 = GetTransformationMatrix(translationVector, orientationVector)
            ' Same block as Fix3Box1, at z = -0.25·AA.
            If (DimAA.Value * 0.2 > 0) Then
                translationVector = New Vector(-(DimXX.Value * 0.1) / 4, 0, -DimAA.Value * 0.3 + (DimAA.Value * 0.05))
                orientationVector = New Vector(0, Math.PI / 2, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix6 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim positions As New Collection(Of Position)()
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), -(((DimXX.Value * 0.1) / 2) / 2), False))
                positions.Add(New Position(0, (DimAA.Value * 0.1) / 2, -(((DimXX.Value * 0.1) / 2) / 2), False))
                positions.Add(New Position(0, (DimAA.Value * 0.1) / 2, ((DimXX.Value * 0.1) / 2) / 2, False))
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), ((DimXX.Value * 0.1) / 2) / 2, False))
                positions.Add(New Position(0, -((DimAA.Value * 0.1) / 2), -(((DimXX.Value * 0.1) / 2) / 2), False))

                Dim lineString As New LineString3d(positions)
                Dim geometry3d As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimAA.Value * 0.2, True)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix4Box1") = geometry3d
            End If

            ' The cylinders repeat the third group's positions: -0.25·AA and -0.45·AA for the
            ' AA-sized ones.
            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, -DimAA.Value * 0.3 + (DimAA.Value * 0.05))
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix6 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimAA.Value * 0.1) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix4Cylinder1") = geometry3d
            End If

            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, -DimAA.Value * 0.45)
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix6 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimAA.Value * 0.1) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix4Cylinder2") = geometry3d
            End If

            ' The bolt-sized cylinder is at -0.5·ZZ, the same as Fix3Cylinder3 but on the +Y side.
            If (DimXX.Value * 0.1 / 2 > 0) Then
                translationVector = New Vector(0, 0, -(DimZZ.Value * 0.5))
                orientationVector = New Vector(0, Math.PI, 0)
                tMatrix1 = GetTransformationMatrix(translationVector, orientationVector)
                tMatrix1 = tMatrix6 * tMatrix1
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry3d As Geometry3d = SymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimBoltDia.Value) / 2, (DimXX.Value * 0.1) / 2)
                geometry3d.Transform(tMatrix1)
                ' Outputs are managed through the aspect object.
                SimplePhysical.Outputs("Fix4Cylinder3") = geometry3d
            End If


            'Process Connections:
            translationVector = New Vector(0, 0, 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(translationVector, orientationVector)

            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value * 0.5), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix4 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix5 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix6 = GetTransformationMatrix(translationVector, orientationVector)

            translationVector = New Vector(0, 0, 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(translationVector, orientationVector)

            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value * 0.5), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix4 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix5 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix6 = GetTransformationMatrix(translationVector, orientationVector)

            translationVector = New Vector(0, 0, 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(translationVector, orientationVector)

            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value * 0.5), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix4 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix5 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix6 = GetTransformationMatrix(translationVector, orientationVector)

            translationVector = New Vector(0, 0, 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(translationVector, orientationVector)

            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value * 0.5), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix4 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix5 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix6 = GetTransformationMatrix(translationVector, orientationVector)

            translationVector = New Vector(0, 0, 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix2 = GetTransformationMatrix(translationVector, orientationVector)

            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix3 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value * 0.5), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix4 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, -(DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix5 = GetTransformationMatrix(translationVector, orientationVector)
            translationVector = New Vector(0, (DimYY.Value / 2), 0)
            orientationVector = New Vector(0, 0, 0)
            tMatrix6 = GetTransformationMatrix(translationVector, orientationVector)
        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace, so a
            ' failure in any shape stops output construction and reaches the caller unchanged.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The assembly step runs apart from ConstructOutputs and handles only the datum-point output.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' CType throws InvalidCastException if the occurrence is not Equipment, which ends the
            ' evaluation before the datum point is touched.
            _equipment = CType(Me.Occurrence, Equipment)

            ' An output the user has deleted is neither recreated nor re-placed.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' On the first evaluation the output is empty, so it is created and placed. On
                ' later evaluations it is re-placed at the origin only while the user has not
                ' taken control of its behaviour.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed only while the user controls the datum's
                ' behaviour. It is recomputed on every evaluation so it follows changes to that
                ' control.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            EvaluateWeightCG(Me.Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the datum shape and places it immediately through EvaluateDatumPoint1, so a new
    ''' output and a re-evaluated one follow the same placement rule.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim translation As New Position(0, 0, 0)
        ' The name "DatumPoint1" matches the assembly output declared above. The shape goes in the
        ' Maintenance aspect along the primary axis at the origin.
        Dim datumPointShape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Maintenance, AxisDirection.Primary, translation, False)
        Dim businessObject As BusinessObject = datumPointShape
        ' The shape is passed back up as a BusinessObject so it can be assigned to
        ' DatumPoint1.Output.
        EvaluateDatumPoint1(businessObject)

        Return businessObject
    End Function
    ''' <summary>
    ''' Expects a GenericShape; any other BusinessObject makes the CType throw.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPointShape As GenericShape = CType(businessObject, GenericShape)
        Dim translation As Position = New Position(0, 0, 0)

        ' The datum is pinned to the parent's origin, (0,0,0), on every evaluation. Changing this
        ' translation moves it for every instance not under user control.
        SetChildPositonRelativeToParent(datumPointShape, translation)
    End Sub

    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function


    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub


End Class
