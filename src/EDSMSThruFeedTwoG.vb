' Builds the 3D shapes and connection points of a box-shaped equipment part from thirteen length
' inputs, all in model units. ConstructOutputs fills the physical aspect with named solids: a body
' box, a hub cylinder, two bolts, two mount boxes and two surface-cover stacks. Each solid is
' skipped when the dimension that sets its size is not positive. EvaluateAssembly runs separately:
' it caches the occurrence in _equipment, then creates or refreshes a datum point and two cable
' ports. GetTransformationMatrix is shared by the solids and the ports, so each port lands at the
' same local point as one end of the hub cylinder.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports SP3DCommonMid = Ingr.SP3D.Common.Middle
Imports EquipCnst = Ingr.SP3D.Equipment.Middle

''' <summary>
''' Symbol file definition for Equipment component
''' </summary>
<VariableOutputs(), CacheOption(SP3DCommonMid.CacheOptionType.Cached), SymbolVersion("1.0.0.0")> _
Public Class EDSMSThruFeedTwoG

    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    ''' <summary>
    ''' The occurrence cast to Equipment, assigned at the start of each EvaluateAssembly call; the
    ''' cable-port methods read its Part and Matrix, so they are only valid after that assignment in
    ''' the same pass.
    ''' </summary>
    Private _equipment As EquipCnst.Equipment

    ''' <summary>
    ''' Only forwards to the base constructor; the inputs, outputs and the physical aspect are all
    ''' declared through the attributed fields below, not set up here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#Region "Inputs/Outputs Definitions"

    '++ Symbol inputs 

    ' Input representing the catalog part used for EDSMSThruFeedTwoG
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ' Input representing DimBoltDia Input
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> _
    Public DimBoltDia As InputDouble

    ' Input representing DimBoltH Input
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> _
    Public DimBoltH As InputDouble

    ' Input representing DimBoltV Input
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> _
    Public DimBoltV As InputDouble

    ' Input representing DimDep Input
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> _
    Public DimDep As InputDouble

    ' Input representing DimHubD Input
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.01905)> _
    Public DimHubD As InputDouble

    ' Input representing DimHubDist Input
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.022225)> _
    Public DimHubDist As InputDouble

    ' Input representing DimHubH Input
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> _
    Public DimHubH As InputDouble

    ' Input representing DimInDep Input
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> _
    Public DimInDep As InputDouble

    ' Input representing DimLen Input
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> _
    Public DimLen As InputDouble

    ' Input representing DimMThk Input
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> _
    Public DimMThk As InputDouble

    ' Input representing DimSThk Input
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0508)> _
    Public DimSThk As InputDouble

    ' Input representing DimSW Input
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> _
    Public DimSW As InputDouble

    ' Input representing DimWid Input
    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)> _
    Public DimWid As InputDouble


    '++ Symbol outputs 

    ' Output representing the DatumPoint1 that is non-physical
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Hidden)> _
    Public DatumPoint1 As AssemblyOutput

    ' Output representing the CablePort1 that is non-physical
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort1 As AssemblyOutput

    ' Output representing the CablePort2 that is non-physical
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' Flat copy of a PipePortDef's values into public fields, taken once at construction; later
    ''' changes to the source definition are not reflected.
    ''' </summary>
    Private Class PipingPort

        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are filled only when TerminationClass equals 5;
            ' for any other class both are forced to 0, while the combined
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth fields keep the raw
            ' values either way.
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
            ' The nominal diameter is split into its numeric size and its unit string, so the two
            ' must be read together to compare ports.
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
    End Class

    ' Symbol definitions
    '++   aspect definitions
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

#End Region


    ''' <summary>
    ''' Turns a translation and three rotation angles in radians into a 4x4 placement matrix via
    ''' quaternion components. Example: rotation (0, π, 0) gives sy = 1, cy = 0, sz = 0, cz = 1, sx
    ''' = 0, cx = 1, so w = 0, x = 0, y = 0, z = 1, and the rotation part becomes diagonal (-1, 1,
    ''' -1), a half turn about Y that negates X and Z. Rotation (0, 0, 0) gives x = 1 and an
    ''' identity rotation. The result is returned as Object, so callers assign or cast it to
    ''' Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' Half angles are used because each quaternion component is built from sines and cosines
        ' of half the rotation angle.
        Dim sy As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cy As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sz As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cz As Double = Math.Cos(eulerAngles.Z / 2)

        Dim sx As Double = Math.Sin(eulerAngles.X / 2)
        Dim cx As Double = Math.Cos(eulerAngles.X / 2)

        ' These two products are shared by w and x; the four components then mix the X half-angle
        ' terms with the Y and Z ones.
        Dim xFactor1 As Double = cy * cz
        Dim xFactor2 As Double = sy * sz
        Dim w As Double = sx * xFactor1 - cx * xFactor2
        Dim z As Double = cx * sy * cz + sx * cy * sz
        Dim y As Double = cx * cy * sz - sx * sy * cz
        Dim x As Double = cx * xFactor1 + sx * xFactor2
        Dim translationMatrix As Matrix4X4 = New Matrix4X4()
        ' Indices 0 to 10 hold the 3x3 rotation in three groups of four, with the fourth slot of
        ' each group set to 0. For rotation (0, π/2, 0) the groups come out as (0, 0, -1), (0, 1,
        ' 0) and (1, 0, 0).
        translationMatrix.SetIndexValue(0, x * x + w * w - z * z - y * y) '/* m00 */
        translationMatrix.SetIndexValue(1, (2 * w * z + 2 * x * y)) '/* m01 */
        translationMatrix.SetIndexValue(2, (2 * w * y - 2 * x * z)) '/* m02 */
        translationMatrix.SetIndexValue(3, 0) '/* m03 */
        translationMatrix.SetIndexValue(4, (2 * w * z - 2 * x * y)) '/* m10 */
        translationMatrix.SetIndexValue(5, x * x - w * w + z * z - y * y) '/* m11 */
        translationMatrix.SetIndexValue(6, (2 * z * y + 2 * x * w)) '/* m12 */
        translationMatrix.SetIndexValue(7, 0) '/* m13 */
        translationMatrix.SetIndexValue(8, (2 * w * y + 2 * x * z)) '/* m20 */
        translationMatrix.SetIndexValue(9, (2 * z * y - 2 * x * w)) '/* m21 */
        translationMatrix.SetIndexValue(10, x * x - w * w - z * z + y * y) '/* m22 */
        translationMatrix.SetIndexValue(11, 0) '/* m23 */
        ' The translation sits in indices 12 to 14 with 1 in index 15, so a zero translation and
        ' zero rotation give the identity matrix.
        translationMatrix.SetIndexValue(12, translation.X) '/* m30 */
        translationMatrix.SetIndexValue(13, translation.Y) '/* m31 */
        translationMatrix.SetIndexValue(14, translation.Z) '/* m32 */
        translationMatrix.SetIndexValue(15, 1) '/* m33 */
        Return translationMatrix
    End Function

    ''' <summary>
    ''' Creates every physical solid, each as a profile or primitive built at the origin and then
    ''' moved by its own placement matrix; results are stored by name in the SimplePhysical outputs,
    ''' and an output whose guard fails is simply not written.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim oSymbolGeometryHelper As Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            ' One helper serves all primitives; its active matrix is reset to a fresh Matrix4X4
            ' before each CreateCylinder or CreateTrapezoid call, so placement comes only from the
            ' explicit Transform that follows.
            oSymbolGeometryHelper = New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper()

            'TypeDeclarations
            Dim localPosition As Vector
            Dim rotation As Vector

            ' These matrices are overwritten before use; only rotMatrix, coverMatrix1 and
            ' coverMatrix2 are carried between sections and combined with the per-solid matrix.
            Dim rotMatrix2 As Matrix4X4 = New Matrix4X4()
            Dim rotMatrix As Matrix4X4 = New Matrix4X4()
            Dim coverMatrix1 As Matrix4X4 = New Matrix4X4()
            Dim coverMatrix2 As Matrix4X4 = New Matrix4X4()

            Dim geometry As Geometry3d
            Dim lineString As System.Collections.ObjectModel.Collection(Of Position)

            ' The body box needs a positive inside depth because that value is its extrusion
            ' length.
            If (DimInDep.Value > 0) Then
                'PartInputByMember

                'LocalPartSection_BodyBox1
                'VectorByMember
                localPosition = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                ' A half turn about Y flips the +X extrusion to -X. With the defaults, Dep - InDep
                ' = 0.0777875 - 0.0682625 = 0.009525, so after the flip the body spans X from
                ' -0.009525 to -0.0777875, ending at -DimDep.
                rotation = New Vector(0, Math.PI, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' A closed rectangle in the YZ plane at X = 0, DimWid wide in Y and DimLen long in
                ' Z, centred on the origin; the first corner is repeated at the end to close the
                ' outline.
                lineString = New System.Collections.ObjectModel.Collection(Of Position)()
                lineString.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                lineString.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                lineString.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                lineString.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                lineString.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                ' The rectangle is swept along +X by DimInDep to make the box, before the
                ' placement matrix is applied.
                geometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), DimInDep.Value, True)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("BodyBox1") = geometry
            End If
            ' The guard tests the full hub length, DimLen plus both hub heights; with the defaults
            ' that is 0.12938125 + 2 × 0.0206375 = 0.17065625.
            If (DimLen.Value + 2 * DimHubH.Value > 0) Then
                'PartInputByMember

                'LocalPartSection_Hubb1
                'VectorByMember
                localPosition = New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
                ' Translation Z is half the hub length, 0.085328125 with the defaults, and X is
                ' -DimHubDist; EvaluateCablePort1 uses the same translation and rotation, so that
                ' port sits at this point.
                rotation = New Vector(0, Math.PI / 2, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                ' Radius is 1.25 times half the hub diameter: 0.01905 × 1.25 / 2 = 0.01190625 with
                ' the defaults.
                geometry = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + 2 * DimHubH.Value)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("HubCylinder1") = geometry
            End If
            'LocalPartSection_Holes1
            'VectorByMember
            localPosition = New Vector(0, 0, 0)
            ' Zero translation and zero rotation make rotMatrix the identity, so multiplying a
            ' bolt or mount matrix by it leaves that matrix unchanged.
            rotation = New Vector(0, 0, 0)
            'RtMatByMember
            rotMatrix = GetTransformationMatrix(localPosition, rotation)

            ' Both bolts are guarded by the mount thickness because that value is their cylinder
            ' length.
            If (DimMThk.Value > 0) Then
                'PartInputByMember

                'LocalPartSection_Bolt002
                'VectorByMember
                localPosition = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                ' Bolt 1 sits at +DimBoltH in Y and +DimBoltV/2 in Z; with the defaults that is
                ' (0, 0.0333375, 0.0746125).
                rotation = New Vector(0, Math.PI, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                ' rotMatrix holds the identity here, so the product keeps the bolt's own
                ' placement.
                rotMatrix2 = rotMatrix * rotMatrix2
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geometry = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("Bolt1") = geometry
            End If
            ' Bolt 2 is placed at the diagonally opposite point, with both Y and Z negated: (0,
            ' -0.0333375, -0.0746125) with the defaults.
            If (DimMThk.Value > 0) Then
                'PartInputByMember

                'LocalPartSection_Bolt001
                'VectorByMember
                localPosition = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                rotation = New Vector(0, Math.PI, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                rotMatrix2 = rotMatrix * rotMatrix2
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geometry = oSymbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("Bolt2") = geometry
            End If
            ' Multiplying by 1.5 does not change the sign, so this guard passes exactly when
            ' DimHubH is positive; the same product is the extrusion length below.
            If (DimHubH.Value * 1.5 > 0) Then
                'PartInputByMember

                'LocalPartSection_MountBox1
                'VectorByMember
                localPosition = New Vector(-DimMThk.Value / 2, (DimSW.Value - DimHubD.Value * 1.5) / 4, DimLen.Value / 2 + DimHubH.Value)
                ' The box centre goes to the hub end in Z (DimLen/2 + DimHubH = 0.085328125 with
                ' the defaults) and is offset in Y by (DimSW - 1.5 × DimHubD)/4 = (0.0889 -
                ' 0.028575)/4 = 0.01508125.
                rotation = New Vector(0, Math.PI / 2, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                rotMatrix2 = rotMatrix * rotMatrix2
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New System.Collections.ObjectModel.Collection(Of Position)()
                ' Half-width in Y is (DimSW + 1.5 × DimHubD)/4, giving 0.117475/4 = 0.02936875
                ' with the defaults; depth in Z is DimMThk centred on zero.
                lineString.Add(New Position(0, -(DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, -DimMThk.Value / 2, False))
                lineString.Add(New Position(0, (DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, -DimMThk.Value / 2, False))
                lineString.Add(New Position(0, (DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, DimMThk.Value / 2, False))
                lineString.Add(New Position(0, -(DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, DimMThk.Value / 2, False))
                lineString.Add(New Position(0, -(DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, -DimMThk.Value / 2, False))
                ' The profile is swept along +X by 1.5 × DimHubH before the quarter turn about Y
                ' reorients it.
                geometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), DimHubH.Value * 1.5, True)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("MountBox1") = geometry
            End If
            ' MountBox2 mirrors MountBox1 through the origin: Y offset and Z position are negated
            ' and the rotation is -π/2 instead of π/2.
            If (DimHubH.Value * 1.5 > 0) Then
                'PartInputByMember

                'LocalPartSection_MountBox2
                'VectorByMember
                localPosition = New Vector(-DimMThk.Value / 2, -(DimSW.Value - DimHubD.Value * 1.5) / 4, -DimLen.Value / 2 - DimHubH.Value)
                rotation = New Vector(0, -Math.PI / 2, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                rotMatrix2 = rotMatrix * rotMatrix2
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New System.Collections.ObjectModel.Collection(Of Position)()
                lineString.Add(New Position(0, -(DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, -DimMThk.Value / 2, False))
                lineString.Add(New Position(0, (DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, -DimMThk.Value / 2, False))
                lineString.Add(New Position(0, (DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, DimMThk.Value / 2, False))
                lineString.Add(New Position(0, -(DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, DimMThk.Value / 2, False))
                lineString.Add(New Position(0, -(DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, -DimMThk.Value / 2, False))
                geometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), DimHubH.Value * 1.5, True)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("MountBox2") = geometry
            End If
            'RtMatByMember
            localPosition = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            ' Shifts the first surface cover in Y by DimWid/2 - DimSW/2 = 0.09128125 - 0.04445 =
            ' 0.04683125 with the defaults, so the cover's ±DimSW/2 profile spans Y from
            ' 0.00238125 to 0.09128125 and its outer edge meets the body's half width.
            coverMatrix1 = GetTransformationMatrix(localPosition, rotation)
            ' A quarter of the cover thickness is this box's extrusion length, so the guard passes
            ' only for a positive DimSThk.
            If (DimSThk.Value * 0.25 > 0) Then
                'PartInputByMember

                'LocalPartSection_SurfaceCoverBox1
                'VectorByMember
                localPosition = New Vector(-DimDep.Value, 0, 0)
                ' Starts at X = -DimDep, the far face of the body box, and the half turn sends the
                ' extrusion further toward -X.
                rotation = New Vector(0, Math.PI, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                rotMatrix2 = coverMatrix1 * rotMatrix2
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New System.Collections.ObjectModel.Collection(Of Position)()
                lineString.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                lineString.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                lineString.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                lineString.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                lineString.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                ' This plate takes 0.25 of DimSThk: 0.0127 with the default 0.0508.
                geometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("SurfaceCoverBox1") = geometry
            End If
            ' The small box sits 0.9 × DimSThk past the body face and is 0.1 × DimSThk thick, so
            ' its outer face lands at -DimDep - DimSThk.
            If (DimSThk.Value * 0.1 > 0) Then
                'PartInputByMember

                'LocalPartSection_SurfaceCoverBox2
                'VectorByMember
                localPosition = New Vector(-DimDep.Value - DimSThk.Value * 0.9, 0, 0)
                rotation = New Vector(0, Math.PI, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                rotMatrix2 = coverMatrix1 * rotMatrix2
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New System.Collections.ObjectModel.Collection(Of Position)()
                lineString.Add(New Position(0, -DimSW.Value * 0.6 / 2, -DimLen.Value * 0.1 / 2, False))
                lineString.Add(New Position(0, DimSW.Value * 0.6 / 2, -DimLen.Value * 0.1 / 2, False))
                lineString.Add(New Position(0, DimSW.Value * 0.6 / 2, DimLen.Value * 0.1 / 2, False))
                lineString.Add(New Position(0, -DimSW.Value * 0.6 / 2, DimLen.Value * 0.1 / 2, False))
                lineString.Add(New Position(0, -DimSW.Value * 0.6 / 2, -DimLen.Value * 0.1 / 2, False))
                ' The small box's outline is 60% of DimSW by 10% of DimLen, centred like the
                ' plate.
                geometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), DimSThk.Value * 0.1, True)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("SurfaceCoverBox2") = geometry
            End If
            'LocalPartSection_SurfaceCoverPrism1
            'VectorByMember
            localPosition = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
            ' The prism starts where the 0.25 plate ends; its height 0.65 × DimSThk brings it to
            ' 0.9, where the small box begins, so the three pieces use the full DimSThk. Unlike
            ' the boxes it has no guard and is created for every input.
            rotation = New Vector(0, Math.PI, 0)
            'RtMatByMember
            rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
            rotMatrix2 = coverMatrix1 * rotMatrix2
            'SymbolGeometryHelperByMember
            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
            ' Widths are 0.7 × DimSW, the lengths are 0.7 and 0.4 of DimLen, and the height is
            ' 0.65 × DimSThk: 0.03302 with the defaults.
            geometry = oSymbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimSW.Value * 0.7, DimLen.Value * 0.7, DimSW.Value * 0.7, DimLen.Value * 0.4, DimSThk.Value * 0.65, True)
            ' The 0/1 matrix reorders the trapezoid's axes and is combined with the cover
            ' placement, so the prism lines up with the X-extruded boxes.
            geometry.Transform(rotMatrix2 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            'AssemblyOutputByMember
            SimplePhysical.Outputs("SurfaceCoverPrism1") = geometry
            'RtMatByMember
            localPosition = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            ' The second cover uses the opposite Y shift, -0.04683125 with the defaults, placing
            ' it flush with the other side of the body width.
            coverMatrix2 = GetTransformationMatrix(localPosition, rotation)
            ' The second cover repeats the first cover's plate, small box and prism with identical
            ' sizes and X offsets; only coverMatrix2 differs.
            If (DimSThk.Value * 0.25 > 0) Then
                'PartInputByMember

                'LocalPartSection_SurfaceCover2Box1
                'VectorByMember
                localPosition = New Vector(-DimDep.Value, 0, 0)
                rotation = New Vector(0, Math.PI, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                rotMatrix2 = coverMatrix2 * rotMatrix2
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New System.Collections.ObjectModel.Collection(Of Position)()
                lineString.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                lineString.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                lineString.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                lineString.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                lineString.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                geometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("SurfaceCover2Box1") = geometry
            End If
            If (DimSThk.Value * 0.1 > 0) Then
                'PartInputByMember

                'LocalPartSection_SurfaceCover2Box2
                'VectorByMember
                localPosition = New Vector(-DimDep.Value - DimSThk.Value * 0.9, 0, 0)
                rotation = New Vector(0, Math.PI, 0)
                'RtMatByMember
                rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
                rotMatrix2 = coverMatrix2 * rotMatrix2
                'SymbolGeometryHelperByMember
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New System.Collections.ObjectModel.Collection(Of Position)()
                lineString.Add(New Position(0, -DimSW.Value * 0.6 / 2, -DimLen.Value * 0.1 / 2, False))
                lineString.Add(New Position(0, DimSW.Value * 0.6 / 2, -DimLen.Value * 0.1 / 2, False))
                lineString.Add(New Position(0, DimSW.Value * 0.6 / 2, DimLen.Value * 0.1 / 2, False))
                lineString.Add(New Position(0, -DimSW.Value * 0.6 / 2, DimLen.Value * 0.1 / 2, False))
                lineString.Add(New Position(0, -DimSW.Value * 0.6 / 2, -DimLen.Value * 0.1 / 2, False))
                geometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), DimSThk.Value * 0.1, True)

                geometry.Transform(rotMatrix2)
                'AssemblyOutputByMember
                SimplePhysical.Outputs("SurfaceCover2Box2") = geometry
            End If
            'LocalPartSection_SurfaceCover2Prism1
            'VectorByMember
            localPosition = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
            rotation = New Vector(0, Math.PI, 0)
            'RtMatByMember
            rotMatrix2 = GetTransformationMatrix(localPosition, rotation)
            ' Same placement as the first prism, moved to the second cover's Y position by
            ' coverMatrix2.
            rotMatrix2 = coverMatrix2 * rotMatrix2
            'SymbolGeometryHelperByMember
            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
            geometry = oSymbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimSW.Value * 0.7, DimLen.Value * 0.7, DimSW.Value * 0.7, DimLen.Value * 0.4, DimSThk.Value * 0.65, True)
            geometry.Transform(rotMatrix2 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            'AssemblyOutputByMember
            SimplePhysical.Outputs("SurfaceCover2Prism1") = geometry
            'VectorByMember
            localPosition = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            'RtMatByMember
            rotMatrix = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix1 = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix2 = GetTransformationMatrix(localPosition, rotation)
            'VectorByMember
            localPosition = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            'RtMatByMember
            rotMatrix = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix1 = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix2 = GetTransformationMatrix(localPosition, rotation)
            'VectorByMember
            localPosition = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            'RtMatByMember
            rotMatrix = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix1 = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix2 = GetTransformationMatrix(localPosition, rotation)
            'VectorByMember
            localPosition = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            'RtMatByMember
            rotMatrix = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix1 = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix2 = GetTransformationMatrix(localPosition, rotation)
            'VectorByMember
            localPosition = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            'RtMatByMember
            rotMatrix = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix1 = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix2 = GetTransformationMatrix(localPosition, rotation)
            'VectorByMember
            localPosition = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            'RtMatByMember
            rotMatrix = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix1 = GetTransformationMatrix(localPosition, rotation)
            'RtMatByMember
            localPosition = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            coverMatrix2 = GetTransformationMatrix(localPosition, rotation)
        Catch ex As Exception
            ' Rethrows the original exception with its stack trace, so any failure ends the whole
            ' ConstructOutputs call at the caller.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the non-physical outputs in a fixed order: datum point, then cable port 1, then
    ''' cable port 2, then the weight and CG hook.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        Try
            ' Must run first: every cable-port create or evaluate call reads _equipment.
            _equipment = CType(Me.Occurrence, EquipCnst.Equipment)

            ' Evaluate DatumPoint1 Output (non-physical)
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                ' A missing output is created, and the create function also runs its evaluate
                ' step. An existing output is re-placed only when the user has not taken control
                ' of its behavior.
                If (Me.DatumPoint1.Output Is Nothing) Then
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                        EvaluateDatumPoint1(Me.DatumPoint1.Output)
                    End If
                End If
                ' The output may be deleted on its own only while the user controls its behavior;
                ' otherwise it stays tied to the assembly.
                Me.DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If

            ' Evaluate CablePort1 Output (non-physical)
            If Not Me.CablePort1.HasBeenDeletedByUser Then
                If (Me.CablePort1.Output Is Nothing) Then
                    ' Creating port 1 places it at once, so a new port and a refreshed one end up
                    ' at the same location.
                    Me.CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                        EvaluateCablePort1(Me.CablePort1.Output)
                    End If
                End If
                Me.CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If

            ' Evaluate CablePort2 Output (non-physical)
            If Not Me.CablePort2.HasBeenDeletedByUser Then
                If (Me.CablePort2.Output Is Nothing) Then
                    ' Port 2 follows the same create-or-refresh rules as port 1, with its own
                    ' deletion and user-control flags.
                    Me.CablePort2.Output = CreateCablePort2()
                Else
                    If Not IsBehaviorControlledByUser(Me.CablePort2.Output) Then
                        EvaluateCablePort2(Me.CablePort2.Output)
                    End If
                End If
                Me.CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort2.Output)
            End If

            'Evaluate weight and CG for custom override of weight and CG computation.
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            ' Rethrows unchanged, so an error in any output stops the remaining evaluation steps
            ' in this pass.
            Throw
        End Try
    End Sub

    'The following delegate method is for IJCablePort on 
    '.CablePort
    Private Function CreateCablePort1() As BusinessObject
        Dim port As CablePort
        ' The port carries the equipment part number and index 1, which keeps it distinct from
        ' port 2, built with index 2.
        port = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim result As BusinessObject = port

        ' Placement is not repeated here; it is delegated to EvaluateCablePort1 so that creation
        ' and later refreshes share one formula.
        EvaluateCablePort1(result)

        Return result
    End Function

    Private Sub EvaluateCablePort1(ByVal outputObject As BusinessObject)

        Dim port As CablePort = CType(outputObject, CablePort)
        ' Marks the port as placed from reference geometry before its location and normal are
        ' written.
        port.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry

        ' The same local point as the hub cylinder's placement: (-0.022225, 0, 0.085328125) with
        ' the defaults.
        Dim localPosition As New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
        Dim rotation As New Vector(0, System.Math.PI / 2, 0)
        ' The local placement is combined with the equipment's matrix, so the port's location and
        ' normal follow the equipment wherever it is moved or rotated.
        Dim orientationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(localPosition, rotation), Matrix4X4)
        port.Location = orientationMatrix.Origin
        ' The normal is read from the combined matrix's X axis, so it depends on both the π/2
        ' rotation about Y and the equipment's own orientation.
        port.NormalVector = orientationMatrix.XAxis


    End Sub

    'The following delegate method is for IJCablePort on 
    '.CablePort
    Private Function CreateCablePort2() As BusinessObject
        Dim port As CablePort
        ' Index 2 distinguishes this port from port 1 on the same part.
        port = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        port.PortConstraint.ReferenceGeometry = Me.CablePort2.Output
        Dim result As BusinessObject = port

        EvaluateCablePort2(result)

        Return result
    End Function

    Private Sub EvaluateCablePort2(ByVal outputObject As BusinessObject)

        Dim port As CablePort = CType(outputObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry

        ' Mirrors port 1 in Z only: (-0.022225, 0, -0.085328125) with the defaults. The rotation
        ' is also π/2, so both ports receive the same orientation part and differ only in
        ' location.
        Dim localPosition As New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        Dim rotation As New Vector(0, System.Math.PI / 2, 0)
        ' Like port 1, the result is expressed in the equipment's frame through its matrix.
        Dim orientationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(localPosition, rotation), Matrix4X4)
        port.Location = orientationMatrix.Origin
        port.NormalVector = orientationMatrix.XAxis


    End Sub

    'The following delegate method is for IJUAEqpStructDtmPoint on 
    '.DatumPoint1
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum shape is created at the local origin under the name "DatumPoint1", in the
        ' neutral aspect with the X axis as its direction.
        Dim Position1 As New Position(0, 0, 0)
        Dim datumShape As GenericShape
        datumShape = CreateDatumShape("DatumPoint1", AspectID.Neutral, AxisDirection.XAxis, Position1, False)
        Dim result As BusinessObject = datumShape

        ' Runs the evaluate step straight away so a new datum shape is positioned the same way as
        ' one refreshed later.
        EvaluateDatumPoint1(result)

        Return result
    End Function

    Private Sub EvaluateDatumPoint1(ByVal outputObject As BusinessObject)

        Dim datumShape As GenericShape = CType(outputObject, GenericShape)

        Dim Position1 As New Position(0, 0, 0)
        ' Each refresh pins the datum back to the origin relative to its parent, so it moves with
        ' the equipment and never drifts from it.
        SetChildPositonRelativeToParent(datumShape, Position1)


    End Sub

    ' An implementation function used in the calcuation of positions of  parts
    Private Function ArcTan(ByVal d As Double) As Double
        ' Returns the arc tangent of d in radians, between -π/2 and π/2; for d = 1 the result is
        ' π/4.
        Return Math.Atan(d)
    End Function

    ''Evaluate the weight and CG of the equipment when its excludeWeightCG property 
    ''is set to true. if its excludeWeightCG property is set to False, this function can be left blank
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
