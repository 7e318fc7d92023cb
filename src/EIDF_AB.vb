' Builds a parametric equipment symbol with two parts: a physical aspect made of boxes, tapered
' prisms and cylinders sized from the A–F, bolt diameter and conduit diameter inputs, and an
' assembly of one datum point and two cable ports. ConstructOutputs creates each shape at a local
' origin and places it with a matrix from GetTransformationMatrix. For bolt-corner shapes, that
' matrix is first multiplied by a frame shared by the corner. Each shape is stored under a fixed
' output name. EvaluateAssembly runs separately: it first caches the occurrence as the equipment,
' then creates, re-places or leaves alone each assembly output depending on user deletion and user
' control. The cable port offsets repeat the conduit cylinder's translation and rotation, so the
' two must be changed together.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Marks the symbol as not cached and as having variable outputs. The second attribute fits
''' ConstructOutputs, where most shapes are only added when their guarding size test is positive.
''' </summary>
<CacheOption(CacheOptionType.NonCached)> _
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")>
Public Class EIDF_AB
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    'Equipment Base for Parts and Outputs.
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment

    ''' <summary>
    ''' Input 1 is the catalog part. The dimension inputs that follow take indices 2 to 9, and each
    ''' InputDouble gives its index, name, description and default value.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' A drives every length along X. The body boxes lie between −0.15·A and −0.775·A, and the
    ''' switch box sits at −0.95·A, about −0.2418 with the default 0.254508.
    ''' </summary>
    <InputDouble(2, "DimA", "A", 0.254508)> _
    Public DimA As InputDouble

    ''' <summary>
    ''' B is the bolt spacing in Y. The first corner set sits at y = −B/2, and the (0, B, 0) frames
    ''' lift the others to y = +B/2, which is ±0.0889 with the default 0.1778.
    ''' </summary>
    <InputDouble(3, "DimB", "B", 0.1778)> _
    Public DimB As InputDouble

    ''' <summary>
    ''' Used as a diameter: each bolt cylinder gets radius DimBoltDia/2, which is 0.004318 with the
    ''' default.
    ''' </summary>
    <InputDouble(4, "DimBoltDia", "Mounting Holes", 0.008636)> _
    Public DimBoltDia As InputDouble

    ''' <summary>
    ''' C sets the body width in Y. BodyBox2 uses the full C and BodyBox1 uses 0.8·C, the banners
    ''' are centred on y = C/2, and the switch box is projected 0.45·C long.
    ''' </summary>
    <InputDouble(5, "DimC", "C", 0.321818)> _
    Public DimC As InputDouble

    ''' <summary>
    ''' Gives radius ConDia/2 to the conduit cylinder and ConDia/4 to the switch cylinder. It is
    ''' also used for the switch box profile, whose second extent runs from −ConDia/4 to +ConDia/4.
    ''' </summary>
    <InputDouble(6, "DimConDia", "Control Conduit Diameter", 0.0381)> _
    Public DimConDia As InputDouble

    ''' <summary>
    ''' D places the bolts at z = D/2. Together with E it fixes the mount size: the mount box half
    ''' width and the mount cylinder radius are both E/2 − D/2, which is 0.019558 with the defaults,
    ''' so they only have positive size when E exceeds D.
    ''' </summary>
    <InputDouble(7, "DimD", "D", 0.333502)> _
    Public DimD As InputDouble

    ''' <summary>
    ''' E is the body height in Z: full E for BodyBox2 and 0.85·E for BodyBox1. It also sets the
    ''' conduit length of 0.9625·E and the Z offsets of both cable ports.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.372618)> _
    Public DimE As InputDouble

    ''' <summary>
    ''' F is the X offset shared by the conduit cylinder and both cable ports, all of which are
    ''' placed at x = −F.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.0889)> _
    Public DimF As InputDouble

    'Output Variable Declaration.
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Management_Controlled)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Cable ports 1 and 2 are created and positioned by CreateCablePort1/2 and
    ''' EvaluateCablePort1/2. Their orientation property is flagged read only, whereas the datum
    ''' shape's property is management controlled.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Management_Read_Only)>
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Management_Read_Only)>
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' Holds a plain field-by-field copy of a PipePortDef's values. Nothing in the type keeps it in
    ''' step with the definition after construction.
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
        ''' Copies each definition value. FlangeProjection and SeatingDepth are the only fields
        ''' whose value depends on the termination class.
        ''' </summary>
        Public Sub New(pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' For a flange end, FlangeProjection and SeatingDepth repeat the combined OrSocket
            ' values. For any other class they are zero, while FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth still hold the source values, so callers can read the
            ' flange-only view without checking TerminationClass.
            If pipePortDef.TerminationClass = TerminationClassOptions.tcFlange Then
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
            ' The nominal diameter is split into its size and its units, so NPD must always be
            ' read together with NPDUnitType.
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

    'This Symbol consists all the Aspect where each aspect has multiple Geometrical outputs are constructed.
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
    ''' <summary>
    ''' Builds a 4×4 placement from a translation and three angles in radians. It first forms a unit
    ''' quaternion (w, x, y, z) from half-angle sines and cosines, then expands it into the rotation
    ''' block in elements 0–2, 4–6 and 8–10, with the translation in 12–14 and 1 in element 15. No
    ''' return type is declared, so callers receive an Object that is converted when assigned or
    ''' multiplied as a Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        ' Each angle is halved because quaternion components use half angles. The Y angle feeds s
        ' and c, Z feeds s1 and c1, and X feeds s2 and c2.
        Dim s As Double = Math.Sin(eulerAngles.Y / 2)
        Dim c As Double = Math.Cos(eulerAngles.Y / 2)
        Dim s1 As Double = Math.Sin(eulerAngles.Z / 2)
        Dim c1 As Double = Math.Cos(eulerAngles.Z / 2)
        Dim s2 As Double = Math.Sin(eulerAngles.X / 2)
        Dim c2 As Double = Math.Cos(eulerAngles.X / 2)

        ' Worked example for angles (0, π, 0): s = 1, c = 0, s1 = 0, c1 = 1, s2 = 0, c2 = 1. That
        ' gives w = 0, x = 1, y = 0, z = 0, and the block below becomes diag(−1, 1, −1), a half
        ' turn that negates X and Z. Zero angles give z = 1 and the identity.
        Dim c1c As Double = c1 * c
        Dim s1s As Double = s1 * s
        Dim w As Double = s2 * c1c - c2 * s1s
        Dim x As Double = c2 * s * c1 + s2 * c * s1
        Dim y As Double = c2 * c * s1 - s2 * s * c1
        Dim z As Double = c2 * c1c + s2 * s1s
        Dim matrix As New Matrix4X4
        ' Angles (0, π/2, 0) give w = y = 0 and x = z = √2/2. Elements 0–2 then become (0, 0, −1),
        ' 4–6 become (0, 1, 0) and 8–10 become (1, 0, 0); this is the quarter turn used for the
        ' conduit, the mount boxes and the cable ports.
        matrix.SetIndexValue(0, z * z + w * w - x * x - y * y)
        matrix.SetIndexValue(1, 2 * w * x + 2 * z * y)
        matrix.SetIndexValue(2, 2 * w * y - 2 * z * x)
        ' Elements 3, 7 and 11 stay zero and element 15 is 1, so the matrix is a plain rotation
        ' plus translation with no projective part.
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, 2 * w * x - 2 * z * y)
        matrix.SetIndexValue(5, z * z - w * w + x * x - y * y)
        matrix.SetIndexValue(6, 2 * x * y + 2 * z * w)
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, 2 * w * y + 2 * z * x)
        matrix.SetIndexValue(9, 2 * x * y - 2 * z * w)
        matrix.SetIndexValue(10, z * z - w * w - x * x + y * y)
        matrix.SetIndexValue(11, 0)
        ' The translation is applied after the rotation block, so a point is turned about the
        ' local origin first and then shifted. For example, BodyBox1's profile swept from x = 0 to
        ' 0.45·A ends up spanning −0.15·A to −0.6·A after the half turn and the −0.15·A shift.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        Return matrix
    End Function

    'Creating Output for the given symbol (Which includes Physical and Graphical output).
    Protected Overrides Sub ConstructOutputs()
        ' Every shape below follows the same steps. It builds a local matrix from a translation
        ' and Euler angles, pre-multiplies it by a group frame, resets the helper's active matrix,
        ' creates the shape at the origin, applies Transform, and stores the result under a fixed
        ' name. Any exception is rethrown unchanged, so one failing shape aborts the whole
        ' construction.
        Try
            ' In GetTransformationMatrix, input rotations are in radians
            Dim oSymbolHelper As New SymbolGeometryHelper
            Dim oTranslation As Vector
            Dim oRotation As Vector
            Dim oTransformationMatrix1 As New Matrix4X4
            Dim oParentMatrix As New Matrix4X4
            ' These frames each group the bolt, mount box and mount cylinder of one corner, or the
            ' switch parts, so the shapes of a group share one offset. Each is assigned from
            ' GetTransformationMatrix before it is used.
            Dim Bolt_Bot_Left As New Matrix4X4
            Dim Trap_Right As New Matrix4X4
            Dim Bolt_Top_Right As New Matrix4X4
            Dim Bolt_Bot_Right As New Matrix4X4
            Dim Bolt_Switch As New Matrix4X4

            Dim oGeometry As Geometry3d

            oTranslation = New Vector(0.0, 0.0, 0.0)
            oRotation = New Vector(0.0, 0.0, 0.0)
            ' Zero translation and zero angles give the identity, so multiplying by oParentMatrix
            ' leaves each body matrix as it is. Changing this one matrix would move every shape
            ' built with it.
            oParentMatrix = GetTransformationMatrix(oTranslation, oRotation)

            ''''''Front Box Face''''''
            If 0.45 * DimA.Value > 0 Then
                'create the body box
                oTranslation = New Vector(-0.15 * DimA.Value, 0, 0)
                ' The half turn about Y sends the profile's sweep along +X into −X, so the box
                ' grows from the translation point toward negative X.
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = oParentMatrix * oTransformationMatrix1
                ' The helper's active matrix is reset to a fresh Matrix4X4 before each shape, and
                ' all positioning comes from the Transform call that follows.
                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                Dim profile As ICurve
                Dim vectors As Collection(Of Position)

                vectors = New Collection(Of Position)
                ' Rectangle in the local YZ plane, 0.8·C wide and 0.85·E high and centred on the
                ' origin, about 0.2575 by 0.3167 with the defaults. The fifth point repeats the
                ' first so the line string is closed before projection.
                vectors.Add(New Position(0, (DimC.Value * 0.8) / -2, (DimE.Value * 0.85) / -2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.8) / 2, (DimE.Value * 0.85) / -2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.8) / 2, (DimE.Value * 0.85) / 2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.8) / -2, (DimE.Value * 0.85) / 2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.8) / -2, (DimE.Value * 0.85) / -2, False))

                profile = New LineString3d(vectors)
                Dim direction As Vector = New Vector(1.0, 0.0, 0.0)
                ' Sweeps the closed profile 0.45·A along +X. The True argument asks for a capped,
                ' solid projection.
                oGeometry = New Projection3d(profile, direction, 0.45 * DimA.Value, True)
                oGeometry.Transform(oTransformationMatrix1)

                ' When A is not positive the guard skips this block, and no BodyBox1 output is
                ' written for this run.
                SimplePhysical.Outputs("BodyBox1") = oGeometry
            End If

            ''''''Left Front Box Face (indent)'''''
            If 0.15 * DimA.Value > 0 Then
                'create the body box
                oTranslation = New Vector(-0.6 * DimA.Value, 0, 0)
                ' BodyBox2 starts where BodyBox1 ends, at −0.6·A, and runs a further 0.15·A to
                ' −0.75·A with the full C by E section.
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = oParentMatrix * oTransformationMatrix1
                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                Dim profile As ICurve
                Dim vectors As Collection(Of Position)

                vectors = New Collection(Of Position)
                vectors.Add(New Position(0, (DimC.Value) / -2, (DimE.Value) / -2, False))
                vectors.Add(New Position(0, (DimC.Value) / 2, (DimE.Value) / -2, False))
                vectors.Add(New Position(0, (DimC.Value) / 2, (DimE.Value) / 2, False))
                vectors.Add(New Position(0, (DimC.Value) / -2, (DimE.Value) / 2, False))
                vectors.Add(New Position(0, (DimC.Value) / -2, (DimE.Value) / -2, False))

                profile = New LineString3d(vectors)
                Dim direction As Vector = New Vector(1.0, 0.0, 0.0)
                oGeometry = New Projection3d(profile, direction, 0.15 * DimA.Value, True)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("BodyBox2") = oGeometry
            End If

            ''''Control Banner (right)''''
            If 1 / 5 * DimA.Value > 0 Then
                'create the body box
                oTranslation = New Vector((-0.6 * DimA.Value + 0.025 * DimA.Value), DimC.Value / 2, (-0.2 * DimE.Value / 2 + 0.85 * DimE.Value / 2))
                ' Places the banner at x = −0.575·A, y = C/2 and z = 0.325·E (−0.1·E + 0.425·E).
                ' Its 0.2·E tall profile therefore spans z from 0.225·E to 0.425·E, reaching
                ' exactly the top edge of BodyBox1's section.
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = oParentMatrix * oTransformationMatrix1
                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                Dim profile As ICurve
                Dim vectors As Collection(Of Position)

                vectors = New Collection(Of Position)
                vectors.Add(New Position(0, (DimC.Value * 0.1) / -2, (DimE.Value * 0.2) / -2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.1) / 2, (DimE.Value * 0.2) / -2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.1) / 2, (DimE.Value * 0.2) / 2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.1) / -2, (DimE.Value * 0.2) / 2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.1) / -2, (DimE.Value * 0.2) / -2, False))

                profile = New LineString3d(vectors)
                Dim direction As Vector = New Vector(1.0, 0.0, 0.0)
                ' The banner is 0.2·A deep, so after the half turn it spans x from −0.575·A to
                ' −0.775·A and reaches 0.025·A past BodyBox2's back face at −0.75·A.
                oGeometry = New Projection3d(profile, direction, 0.2 * DimA.Value, True)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("BodyBox3") = oGeometry
            End If

            ''''Control Banner (right)''''
            If 1 / 5 * DimA.Value > 0 Then
                'create the body box
                oTranslation = New Vector((-0.6 * DimA.Value + 0.025 * DimA.Value), DimC.Value / 2, (0.2 * DimE.Value / 2 - 0.85 * DimE.Value / 2))
                ' Mirrors the previous banner: the Z offset is negated to −0.325·E, so the two
                ' banners sit symmetrically about z = 0 on the same y = C/2 face, with identical
                ' section and depth.
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = oParentMatrix * oTransformationMatrix1
                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                Dim profile As ICurve
                Dim vectors As Collection(Of Position)

                vectors = New Collection(Of Position)
                vectors.Add(New Position(0, (DimC.Value * 0.1) / -2, (DimE.Value * 0.2) / -2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.1) / 2, (DimE.Value * 0.2) / -2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.1) / 2, (DimE.Value * 0.2) / 2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.1) / -2, (DimE.Value * 0.2) / 2, False))
                vectors.Add(New Position(0, (DimC.Value * 0.1) / -2, (DimE.Value * 0.2) / -2, False))

                profile = New LineString3d(vectors)
                Dim direction As Vector = New Vector(1.0, 0.0, 0.0)
                oGeometry = New Projection3d(profile, direction, 0.2 * DimA.Value, True)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("BodyBox4") = oGeometry
            End If

            ''''''''''''' Box Prisms '''''''''''''

            '''Face Prism front big'''
            Dim switchAFixed As Boolean = True
            ' The front prism is placed at x = −0.05·A, and its 0.1·A depth equals the distance to
            ' BodyBox1's front face at −0.15·A.
            oTranslation = New Vector(-0.05 * DimA.Value, 0, 0)
            oRotation = New Vector(0#, Math.PI, 0#)
            oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oTransformationMatrix1 = oParentMatrix * oTransformationMatrix1

            oSymbolHelper.SetActiveMatrix(New Matrix4X4)
            ' The two section sizes passed are 0.7·C by 0.75·E and 0.8·C by 0.85·E, the latter
            ' matching BodyBox1's section, with a depth of 0.1·A.
            oGeometry = oSymbolHelper.CreateTrapezoid(OccurrenceConnection, DimC.Value * 0.7, DimE.Value * 0.75, DimC.Value * 0.8, DimE.Value * 0.85, DimA.Value * 0.1, True)
            ' The constant matrix only permutes the axes, with no scale or translation, so the
            ' trapezoid's own axes are reordered to match the body's.
            oGeometry.Transform(oTransformationMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("BodyPrism1") = oGeometry

            '''Face Prism back small'''
            Dim switchAFixedC As Boolean = True
            ' The back prism is placed at −0.75·A, BodyBox2's back face. Its sections of 0.8·C by
            ' 0.85·E and 0.75·C by 0.8·E are both smaller than BodyBox2's full C by E section.
            oTranslation = New Vector(-0.75 * DimA.Value, 0, 0)
            oRotation = New Vector(0#, Math.PI, 0#)
            oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oTransformationMatrix1 = oParentMatrix * oTransformationMatrix1

            oSymbolHelper.SetActiveMatrix(New Matrix4X4)
            oGeometry = oSymbolHelper.CreateTrapezoid(OccurrenceConnection, DimC.Value * 0.8, DimE.Value * 0.85, DimC.Value * 0.75, DimE.Value * 0.8, DimA.Value * 0.1, True)
            oGeometry.Transform(oTransformationMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("BodyPrism2") = oGeometry

            '''Cylindar Prism conduit'''
            If (1.85 * DimE.Value) / 4 + DimE.Value / 2 > 0 Then
                ' Uses the same translation (−F, 0, 0.4625·E) and quarter turn about Y as
                ' EvaluateCablePort1, so cable port 1 lies at this cylinder's local origin. The
                ' guard equals the cylinder length, so it is false only when E is not positive.
                oTranslation = New Vector(-DimF.Value, 0, 0.925 * DimE.Value / 2)
                oRotation = New Vector(0#, Math.PI / 2, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = oParentMatrix * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)

                ' The length is (1.85·E)/4 + E/2 = 0.9625·E, about 0.3586 with the default E, and
                ' the radius is half the conduit diameter.
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimConDia.Value / 2, (1.85 * DimE.Value) / 4 + DimE.Value / 2)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("ConduitCylinder1") = oGeometry
            End If

            ''''''''''''' Cylinders '''''''''''''
            oTranslation = New Vector(0.0, 0.0, 0.0)
            oRotation = New Vector(0.0, 0.0, 0.0)
            ' Bolt_Bot_Left is the identity, so the first corner's shapes keep their local
            ' placement unchanged.
            Bolt_Bot_Left = GetTransformationMatrix(oTranslation, oRotation)

            '''Bolts & Cylinders'''
            If 0.05 * DimA.Value > 0 Then
                'create the Bottom left bolt
                oTranslation = New Vector(0.0, -DimB.Value / 2, DimD.Value / 2)
                ' The bolt is placed at (0, −B/2, D/2) with a half turn about Y, radius BoltDia/2
                ' and length 0.05·A. With the defaults that is y = −0.0889, z = 0.1668 and a
                ' length of 0.0127.
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Bot_Left * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)

                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("Bolt1") = oGeometry
            End If

            '''Mount Boxes&Cylinders'''
            If 1 / 5 * DimD.Value > 0 Then
                ' The mount box shares the bolt's Y and Z but is shifted −0.025·A in X, half the
                ' bolt length, and uses the quarter turn about Y instead of the half turn.
                oTranslation = New Vector(-0.5 * 0.05 * DimA.Value, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI / 2, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Bot_Left * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                Dim profile As ICurve
                Dim vectors As Collection(Of Position)

                vectors = New Collection(Of Position)
                ' The profile's half width is ((E/2 − D/2)·2)/2 = E/2 − D/2 and its half height is
                ' 0.025·A, which is 0.019558 by 0.0063627 with the defaults. It is swept 0.2·D,
                ' about 0.0667, deep. If E equals D, the width collapses to zero.
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / -2, False))
                vectors.Add(New Position(0, (DimE.Value / 2 - DimD.Value / 2) * 2 / 2, (DimA.Value * 0.05) / -2, False))
                vectors.Add(New Position(0, (DimE.Value / 2 - DimD.Value / 2) * 2 / 2, (DimA.Value * 0.05) / 2, False))
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / 2, False))
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / -2, False))

                profile = New LineString3d(vectors)
                Dim direction As Vector = New Vector(1.0, 0.0, 0.0)
                oGeometry = New Projection3d(profile, direction, DimD.Value * 0.2, True)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("MountBox1") = oGeometry
            End If

            ' This guard repeats the bolt's test, and the cylinder uses exactly the bolt's matrix,
            ' so it is concentric with the bolt and has the same 0.05·A length.
            If 0.05 * DimA.Value > 0 Then
                oTranslation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Bot_Left * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius is E/2 − D/2, 0.019558 by default, which is larger than the default
                ' bolt radius of 0.004318, so the bolt lies inside this cylinder.
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, ((DimE.Value / 2 - DimD.Value / 2) * 2) / 2, DimA.Value * 0.05)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("MountCylinder1") = oGeometry
            End If

            '''Bolts & Mounts'''
            oTranslation = New Vector(-0.05 * DimA.Value, 0, 0.0)
            oRotation = New Vector(0#, Math.PI, 0#)
            ' Trap_Right adds a −0.05·A shift in X and a half turn about Y to every shape of the
            ' second corner. The local translations below are identical to the first corner's, so
            ' only this frame tells the two corners apart.
            Trap_Right = GetTransformationMatrix(oTranslation, oRotation)

            If 0.05 * DimA.Value > 0 Then
                'create the Bottom Right cylinder
                oTranslation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                ' The frame comes first and the local matrix second, the same order used for every
                ' corner. Because the half turn does not commute with the (0, −B/2, D/2) offset,
                ' swapping the operands would move these shapes.
                oTransformationMatrix1 = Trap_Right * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("Bolt2") = oGeometry
            End If

            '''Mounts & Cylinders'''
            If 1 / 5 * DimD.Value > 0 Then
                oTranslation = New Vector(-0.5 * 0.05 * DimA.Value, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI / 2, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Trap_Right * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                Dim profile As ICurve
                Dim vectors As Collection(Of Position)

                vectors = New Collection(Of Position)
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / -2, False))
                vectors.Add(New Position(0, (DimE.Value / 2 - DimD.Value / 2) * 2 / 2, (DimA.Value * 0.05) / -2, False))
                vectors.Add(New Position(0, (DimE.Value / 2 - DimD.Value / 2) * 2 / 2, (DimA.Value * 0.05) / 2, False))
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / 2, False))
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / -2, False))

                profile = New LineString3d(vectors)
                Dim direction As Vector = New Vector(1.0, 0.0, 0.0)
                oGeometry = New Projection3d(profile, direction, DimD.Value * 0.2, True)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("MountBox2") = oGeometry
            End If

            If 0.05 * DimA.Value > 0 Then
                oTranslation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Trap_Right * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, ((DimE.Value / 2 - DimD.Value / 2) * 2) / 2, DimA.Value * 0.05)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("MountCylinder2") = oGeometry
            End If

            oTranslation = New Vector(0, DimB.Value, 0)
            oRotation = New Vector(0.0, 0.0, 0.0)
            ' A pure (0, B, 0) shift with no rotation, so this corner is the first corner moved by
            ' B in Y and its shapes land at y = +B/2.
            Bolt_Top_Right = GetTransformationMatrix(oTranslation, oRotation)

            '''Bolts & Cylinders'''
            If 0.05 * DimA.Value > 0 Then
                'create the top left bolt
                oTranslation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                ' The local offsets are identical to Bolt1's; only the Bolt_Top_Right frame lifts
                ' this bolt by B.
                oTransformationMatrix1 = Bolt_Top_Right * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)

                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("Bolt3") = oGeometry
            End If

            '''Mount Boxes&Cylinders'''
            If 1 / 5 * DimD.Value > 0 Then
                oTranslation = New Vector(-0.5 * 0.05 * DimA.Value, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI / 2, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Top_Right * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                Dim profile As ICurve
                Dim vectors As Collection(Of Position)

                vectors = New Collection(Of Position)
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / -2, False))
                vectors.Add(New Position(0, (DimE.Value / 2 - DimD.Value / 2) * 2 / 2, (DimA.Value * 0.05) / -2, False))
                vectors.Add(New Position(0, (DimE.Value / 2 - DimD.Value / 2) * 2 / 2, (DimA.Value * 0.05) / 2, False))
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / 2, False))
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / -2, False))

                profile = New LineString3d(vectors)
                Dim direction As Vector = New Vector(1.0, 0.0, 0.0)
                oGeometry = New Projection3d(profile, direction, DimD.Value * 0.2, True)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("MountBox3") = oGeometry
            End If

            If 0.05 * DimA.Value > 0 Then
                oTranslation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Top_Right * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, ((DimE.Value / 2 - DimD.Value / 2) * 2) / 2, DimA.Value * 0.05)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("MountCylinder3") = oGeometry
            End If

            '''Bolts & Mounts'''
            oTranslation = New Vector(-0.05 * DimA.Value, DimB.Value, 0.0)
            oRotation = New Vector(0#, Math.PI, 0#)
            ' Combines the two previous frames: Trap_Right's −0.05·A shift and half turn, plus the
            ' B shift in Y.
            Bolt_Bot_Right = GetTransformationMatrix(oTranslation, oRotation)

            If 0.05 * DimA.Value > 0 Then
                'create the Bottom Right cylinder
                oTranslation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Bot_Right * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)

                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                oGeometry.Transform(oTransformationMatrix1)
                SimplePhysical.Outputs("Bolt4") = oGeometry
            End If

            '''Mounts & Cylinders'''
            If 1 / 5 * DimD.Value > 0 Then
                oTranslation = New Vector(-0.5 * 0.05 * DimA.Value, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI / 2, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Bot_Right * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                Dim profile As ICurve
                Dim vectors As Collection(Of Position)

                vectors = New Collection(Of Position)
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / -2, False))
                vectors.Add(New Position(0, (DimE.Value / 2 - DimD.Value / 2) * 2 / 2, (DimA.Value * 0.05) / -2, False))
                vectors.Add(New Position(0, (DimE.Value / 2 - DimD.Value / 2) * 2 / 2, (DimA.Value * 0.05) / 2, False))
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / 2, False))
                vectors.Add(New Position(0, ((DimE.Value / 2 - DimD.Value / 2) * 2) / -2, (DimA.Value * 0.05) / -2, False))

                profile = New LineString3d(vectors)
                Dim direction As Vector = New Vector(1.0, 0.0, 0.0)
                oGeometry = New Projection3d(profile, direction, DimD.Value * 0.2, True)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("MountBox4") = oGeometry
            End If

            If 0.05 * DimA.Value > 0 Then
                oTranslation = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Bot_Right * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, ((DimE.Value / 2 - DimD.Value / 2) * 2) / 2, DimA.Value * 0.05)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("MountCylinder4") = oGeometry
            End If


            ''''''''''''' Switch '''''''''''''
            oTranslation = New Vector(0.0, 0.0, 0.0)
            oRotation = New Vector(0.0, 0.0, 0.0)
            ' The switch frame is also the identity, so the switch parts are positioned by their
            ' own local matrices alone.
            Bolt_Switch = GetTransformationMatrix(oTranslation, oRotation)

            ' The guard is true only for positive C, which also sets the swept length of 0.45·C.
            If 0.45 * DimC.Value > 0 Then
                ' Places the switch box at x = 0.05·A − A = −0.95·A, about −0.2418 with the
                ' default A. The −π/2 turn about Z gives elements 0–2 = (0, −1, 0) and 4–6 = (1,
                ' 0, 0), so the sweep along X is laid along the Y axis.
                oTranslation = New Vector((0.1 / 2 * DimA.Value - DimA.Value), 0, 0)
                oRotation = New Vector(0, 0, -Math.PI / 2)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Switch * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)
                Dim profile As ICurve
                Dim vectors As Collection(Of Position)

                vectors = New Collection(Of Position)
                ' The profile is 0.1·A in its first extent and ConDia/2 in its second, giving half
                ' extents of 0.05·A and ConDia/4. It is closed by repeating the first point.
                vectors.Add(New Position(0, (0.1 * DimA.Value) / -2, (DimConDia.Value / 2) / -2, False))
                vectors.Add(New Position(0, 0.1 * DimA.Value / 2, (DimConDia.Value / 2) / -2, False))
                vectors.Add(New Position(0, 0.1 * DimA.Value / 2, (DimConDia.Value / 2) / 2, False))
                vectors.Add(New Position(0, (0.1 * DimA.Value) / -2, (DimConDia.Value / 2) / 2, False))
                vectors.Add(New Position(0, (0.1 * DimA.Value) / -2, (DimConDia.Value / 2) / -2, False))

                profile = New LineString3d(vectors)
                Dim direction As Vector = New Vector(1.0, 0.0, 0.0)
                oGeometry = New Projection3d(profile, direction, DimC.Value * 0.45, True)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("SwitchBox1") = oGeometry
            End If

            If 0.15 * DimA.Value > 0 Then
                ' The switch cylinder is placed at −0.85·A with radius ConDia/4 and length 0.15·A,
                ' using the same half turn about Y as the body boxes.
                oTranslation = New Vector(-0.85 * DimA.Value, 0, 0)
                oRotation = New Vector(0#, Math.PI, 0#)
                oTransformationMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oTransformationMatrix1 = Bolt_Switch * oTransformationMatrix1

                oSymbolHelper.SetActiveMatrix(New Matrix4X4)

                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, (DimConDia.Value / 2) / 2, DimA.Value * 0.15)
                oGeometry.Transform(oTransformationMatrix1)

                SimplePhysical.Outputs("SwitchCylinder1") = oGeometry
            End If

            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            oParentMatrix = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Bot_Left = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(-0.05 * DimA.Value, 0, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Trap_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, DimB.Value, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Top_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(-0.05 * DimA.Value, DimB.Value, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Bolt_Bot_Right = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Switch = GetTransformationMatrix(oTranslation, oRotation)


            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            oParentMatrix = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Bot_Left = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(-0.05 * DimA.Value, 0, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Trap_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, DimB.Value, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Top_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(-0.05 * DimA.Value, DimB.Value, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Bolt_Bot_Right = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Switch = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            oParentMatrix = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Bot_Left = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(-0.05 * DimA.Value, 0, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Trap_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, DimB.Value, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Top_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(-0.05 * DimA.Value, DimB.Value, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Bolt_Bot_Right = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Switch = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            oParentMatrix = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Bot_Left = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(-0.05 * DimA.Value, 0, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Trap_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, DimB.Value, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Top_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(-0.05 * DimA.Value, DimB.Value, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Bolt_Bot_Right = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Switch = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            oParentMatrix = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Bot_Left = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(-0.05 * DimA.Value, 0, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Trap_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(0, DimB.Value, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Top_Right = GetTransformationMatrix(oTranslation, oRotation)
            oTranslation = New Vector(-0.05 * DimA.Value, DimB.Value, 0)
            oRotation = New Vector(0, Math.PI, 0)
            Bolt_Bot_Right = GetTransformationMatrix(oTranslation, oRotation)

            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            Bolt_Switch = GetTransformationMatrix(oTranslation, oRotation)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the assembly outputs. 
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        ' All three outputs follow the same rule. An output the user deleted is left alone, a
        ' missing one is created and placed, and an existing one is re-placed only when the user
        ' has not taken control of it. CanDeleteIndependently is then set to whether the user
        ' controls the output.
        Try
            ' _equipment must be set before any Create or Evaluate call, since the cable port
            ' routines read its Part and Matrix. DirectCast throws if the occurrence is not
            ' Equipment.
            _equipment = DirectCast(Occurrence, Equipment)

            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' This is read after creation or evaluation, so a freshly created output that the
                ' user does not control ends up not independently deletable.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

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
            ' Called only after all three outputs are handled, and it receives the occurrence
            ' itself rather than one of the outputs.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Builds cable port 1 on the cached equipment and places it before returning, so
    ''' EvaluateAssembly stores an already positioned output.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' Port index 1 ties this port to the CablePort1 output. The part number comes from the
        ' equipment's part, so _equipment must already be set.
        Dim oCablePort1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        DirectCast(oCablePort1, GenericPort).PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim obusinessobject As BusinessObject = oCablePort1
        EvaluateCablePort1(obusinessobject)
        Return obusinessobject
    End Function
    ''' <summary>
    ''' Re-run on every evaluation the user has not taken over, so changes to F or E move the port.
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
        Dim piOCablePort1 As CablePort = CType(businessObject, CablePort)
        ' Detailed_Offset placement uses an explicit location and normal, both taken from the
        ' combined matrix below.
        DirectCast(piOCablePort1, GenericPort).PortConstraint.PortPlacementType = PortPlacementType.Detailed_Offset
        Dim oTranslationFO1 As Vector = New Vector(-DimF.Value, 0, 0.925 * DimE.Value / 2)
        Dim oRotationFO1 As Vector = New Vector(0.0, Math.PI / 2, 0.0)
        ' The local offset is (−F, 0, 0.4625·E), which is (−0.0889, 0, 0.1723) with the defaults.
        ' Pre-multiplying by the equipment matrix expresses it in the equipment's current
        ' placement, so the port follows the equipment when it moves.
        Dim oCPBodyMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(oTranslationFO1, oRotationFO1)
        DirectCast(piOCablePort1, DistributionPort).Location = oCPBodyMatrix.Origin
        ' The normal is the X axis of the same combined matrix, so it carries the quarter turn
        ' about Y rather than the equipment's own X direction.
        DirectCast(piOCablePort1, DistributionPort).NormalVector = oCPBodyMatrix.XAxis
    End Sub
    Private Function CreateCablePort2() As BusinessObject
        ' Port index 2 is tied to the CablePort2 output; otherwise this port is built exactly like
        ' port 1.
        Dim oCablePort2 As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        DirectCast(oCablePort2, GenericPort).PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim obusinessobject As BusinessObject = oCablePort2
        EvaluateCablePort2(obusinessobject)
        Return obusinessobject
    End Function
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)
        Dim piOCablePort2 As CablePort = CType(businessObject, CablePort)
        DirectCast(piOCablePort2, GenericPort).PortConstraint.PortPlacementType = PortPlacementType.Detailed_Offset
        ' Port 2 mirrors port 1 in Z but sits at −E/2 rather than 0.4625·E, about (−0.0889, 0,
        ' −0.1863) with the defaults, with the same quarter turn.
        Dim oTranslationFO2 As Vector = New Vector(-DimF.Value, 0, -DimE.Value / 2)
        Dim oRotationFO2 As Vector = New Vector(0.0, Math.PI / 2, 0.0)
        Dim oCPBodyMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(oTranslationFO2, oRotationFO2)
        DirectCast(piOCablePort2, DistributionPort).Location = oCPBodyMatrix.Origin
        DirectCast(piOCablePort2, DistributionPort).NormalVector = oCPBodyMatrix.XAxis
    End Sub
    'Creating a DatumPoint1 Shape. The transformation matrix for the created shape is also defined here.
    Private Function CreateDatumPoint1() As BusinessObject
        Dim offset As Position = New Position(0, 0, 0)
        Dim datumPoint As GenericShape
        ' Creates the datum shape in the Process aspect with its axis along positive Z and a zero
        ' offset.
        datumPoint = CreateDatumShape("DatumPoint1", AspectID.Process, AxisDirection.Positive_Z, offset, False)
        Dim obusinessobject As BusinessObject = datumPoint
        EvaluateDatumPoint1(obusinessobject)
        Return obusinessobject
    End Function

    'Evaluate the Transformation Matrix for the created shape is also defined here.
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
        Dim datumPoint As GenericShape = CType(businessObject, GenericShape)
        Dim offset As Position = New Position(0, 0, 0)
        ' A zero offset puts the datum at the parent equipment's origin. This runs on creation and
        ' on each re-evaluation the user has not taken over.
        SetChildPositonRelativeToParent(datumPoint, offset)
    End Sub
    'This function will be Returning the Arctangent value 
    Private Function ArcTan(d As Double) As Double
        ' Returns the angle in radians, between −π/2 and π/2, whose tangent is d.
        Return Math.Atan(d)
    End Function
    ''' <summary>
    ''' Required by ICustomWeightCG and called at the end of EvaluateAssembly with the occurrence.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
