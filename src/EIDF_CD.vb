' Builds a parametric equipment symbol in which eight dimension inputs drive both the solids of
' the physical aspect and the placement of a datum point and two cable ports. ConstructOutputs
' makes boxes, trapezoid prisms and cylinders in local coordinates, positions each one with a
' matrix from GetTransformationMatrix, and stores it under a fixed key in SimplePhysical.Outputs.
' Every solid except the two trapezoid prisms is built only when its own sweep or cylinder length
' is positive. EvaluateAssembly first caches the occurrence in _equipment, then creates or
' re-places each assembly output unless the user has deleted it or taken over its behavior, and
' finally calls EvaluateWeightCG. The cable-port evaluators reuse the conduit cylinder's offsets
' and angles and compose them with the equipment's own matrix, so the ports and the conduit stay
' aligned as dimensions change.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' The attributed fields below declare the symbol's interface: one catalog part input, eight
''' dimension inputs numbered 2 to 9, three assembly outputs and one physical aspect. The numeric
''' arguments of CacheOption and CustomPropertyManagement are cast integers and are used exactly as
''' given.
''' </summary>
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
<CacheOption(CType(4, CacheOptionType))> _
Public Class EIDF_CD
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG
    ''' <summary>
    ''' Equipment occurrence, cached at the start of EvaluateAssembly. CreateCablePort1/2 and
    ''' EvaluateCablePort1/2 read its part number and matrix, so they must not run before
    ''' EvaluateAssembly has set it.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment

    ''' <summary>
    ''' Input 1 is the catalog part, and the dimension inputs follow from index 2. Each InputDouble
    ''' attribute gives an index, a name, a label and a default value.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputCatalogPart(1)> _
    Public InputCatalogPart As Ingr.SP3D.Common.Middle.InputCatalogPart

    '  Standard Part Dimensions

    'Control Enclosure Dimensions
    <InputDouble(2, "DimA", "A", 0.25527)> _
    Public DimA As InputDouble

    ''' <summary>
    ''' DimB and DimD set the mounting pattern. The bolts, mounting boxes and mounting cylinders sit
    ''' at Y = -DimB/2 and Z = DimD/2 in their local frame, and each mounting box is swept 0.2*DimB.
    ''' </summary>
    <InputDouble(3, "DimB", "B", 0.379476)> _
    Public DimB As InputDouble

    ''' <summary>
    ''' Each bolt cylinder uses DimBoltDia/2 as its radius. The mounting boxes and mounting
    ''' cylinders scale it by six, so with the default 0.008636 they are 0.051816 across.
    ''' </summary>
    <InputDouble(4, "DimBoltDia", "Mounting Holes", 0.008636)> _
    Public DimBoltDia As InputDouble

    ''' <summary>
    ''' DimC and DimE size the enclosure cross-section in local Y and Z. BodyBox2 uses them in full,
    ''' BodyBox1 uses 0.8 and 0.9 of them, and the trapezoid prisms use nearby fractions.
    ''' </summary>
    <InputDouble(5, "DimC", "C", 0.439674)> _
    Public DimC As InputDouble

    ''' <summary>
    ''' The conduit cylinder uses DimConDia/2 as its radius. The switch box uses DimConDia/2 as its
    ''' height, and the switch cylinder uses DimConDia/4 as its radius.
    ''' </summary>
    <InputDouble(6, "DimConDia", "Control Conduit Diameter", 0.0635)> _
    Public DimConDia As InputDouble

    <InputDouble(7, "DimD", "D", 0.2921)> _
    Public DimD As InputDouble

    ''' <summary>
    ''' DimE also fixes the two cable-port heights: Z = DimE*0.4625 and Z = -DimE/2, before rotation
    ''' into the equipment frame.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.592074)> _
    Public DimE As InputDouble

    ''' <summary>
    ''' DimF is the X setback, applied as -DimF, shared by the conduit cylinder and both cable
    ''' ports.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.0889)> _
    Public DimF As InputDouble

    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
    Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort2 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    ''' <summary>
    ''' ConstructOutputs stores its solids here by string key, such as "BodyBox1" or "Bolt3".
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As Ingr.SP3D.Common.Middle.AspectDefinition
    ''' <summary>
    ''' Plain holder that copies the values of a catalog pipe port definition.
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
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are copied only when TerminationClass is 5, and
            ' for any other class both are set to 0. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth keep the catalog values in every case.
            If pipePortDef.TerminationClass = 5 Then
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
            ' NPD is split into its numeric size and its unit string.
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
    ''' <summary>
    ''' Builds a 4x4 placement matrix from a translation and three Euler angles in radians. The
    ''' half-angle sines and cosines form a unit quaternion (w, x, y, z), which is expanded into the
    ''' rotation held in indices 0-2, 4-6 and 8-10. Indices 12-14 carry the translation and index 15
    ''' is 1. The function has no As clause, so its result is typed Object and callers assign it or
    ''' CType it to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' A takes the Y angle, B the Z angle and C the X angle. The quaternion formulas below
        ' depend on this pairing, so changing it changes every placement in the class.
        Dim SinA As Double = System.Math.Sin(eulerAngles.Y / 2.0)
        Dim CosA As Double = System.Math.Cos(eulerAngles.Y / 2.0)
        Dim SinB As Double = System.Math.Sin(eulerAngles.Z / 2.0)
        Dim CosB As Double = System.Math.Cos(eulerAngles.Z / 2.0)
        Dim SinC As Double = System.Math.Sin(eulerAngles.X / 2.0)
        Dim CosC As Double = System.Math.Cos(eulerAngles.X / 2.0)

        ' Example: X = 0, Y = PI, Z = 0 gives SinA = 1, CosA ≈ 0, SinB = 0 and CosB = 1. That
        ' yields x = z = 0, y = 1 and w ≈ 0, which is a half-turn about Y.
        Dim cosAcosB As Double = CosA * CosB
        Dim sinAsinB As Double = SinA * SinB
        Dim x As Double = (SinC * cosAcosB) - (CosC * sinAsinB)
        Dim y As Double = (CosC * SinA * CosB) + (SinC * CosA * SinB)
        Dim z As Double = (CosC * CosA * SinB) - (SinC * SinA * CosB)
        Dim w As Double = (CosC * cosAcosB) + (SinC * sinAsinB)

        Dim transformation As New Matrix4X4()

        ' Indices 0-2 are the image of the X axis, 4-6 of Y, and 8-10 of Z. For the half-turn
        ' about Y they come out as (-1, 0, 0), (0, 1, 0) and (0, 0, -1), so X and Z reverse. With
        ' Y = Z = PI instead, x = -1 and w = y = z = 0, giving (1, 0, 0), (0, -1, 0) and (0, 0,
        ' -1), which is a half-turn about X.
        transformation.SetIndexValue(0, (w * w) + (x * x) - (y * y) - (z * z))
        transformation.SetIndexValue(1, (2 * x * y) + (2 * w * z))
        transformation.SetIndexValue(2, (2 * x * z) - (2 * w * y))
        transformation.SetIndexValue(3, 0)
        transformation.SetIndexValue(4, (2 * x * y) - (2 * w * z))
        transformation.SetIndexValue(5, (w * w) - (x * x) + (y * y) - (z * z))
        transformation.SetIndexValue(6, (2 * y * z) + (2 * w * x))
        transformation.SetIndexValue(7, 0)
        transformation.SetIndexValue(8, (2 * x * z) + (2 * w * y))
        transformation.SetIndexValue(9, (2 * y * z) - (2 * w * x))
        transformation.SetIndexValue(10, (w * w) - (x * x) - (y * y) + (z * z))
        transformation.SetIndexValue(11, 0)
        ' The translation is written without rotation, so a point p maps to the rotated p plus
        ' this offset.
        transformation.SetIndexValue(12, translation.X)
        transformation.SetIndexValue(13, translation.Y)
        transformation.SetIndexValue(14, translation.Z)
        transformation.SetIndexValue(15, 1)

        Return transformation

    End Function
    ''' <summary>
    ''' Each shape follows the same steps: set posOffset and posAngle, turn them into transform2,
    ''' compose it with a base frame matrix, build the shape in local coordinates, transform it, and
    ''' store it under its key. posOffset, posAngle, transform2, positions and geom3d are shared by
    ''' all blocks, so each block must reassign them before use.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim symbolGeometryHelper As Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
        Dim posOffset As Vector
        Dim posAngle As Vector
        Dim controlPoint As Ingr.SP3D.Common.Middle.ControlPoint
        Dim geom3d As Ingr.SP3D.Common.Middle.Geometry3d
        Dim outputObject As Ingr.SP3D.Common.Middle.BusinessObject
        Dim positionList As System.Collections.Generic.List(Of Position)
        Dim positions As System.Collections.ObjectModel.Collection(Of Position)
        Dim portPositions As System.Collections.ObjectModel.Collection(Of Position)
        Try
            'Note: ConstructOutputs is almost identical to EvaluateAssembly. ConstructOutputs
            ' only runs when a part is being placed, so instead of doing a full evalutate we
            ' just need to create the outputs.
            'If you're developing a new symbol, it may be easier to put all of your code in
            ' EvaluateAssembly and not implement this method. EquipmentAssemblyDefinition.ConstructOutputs
            ' will automatically call EvaluateAssembly once if you don't override it.
            ' Once your symbol is done, move any code to create outputs to ConstructOutputs
            ' and just call the evaluate* methods there. This will prevent the outputs from being
            ' evaluated twice (and thus quickly) during a standard part placement.
            'Some notes: A symbol is NOT the same as an assembly. This method CAN change the
            ' properties of the assembly but CANNOT create or delete outputs. The SymbolEditor
            ' tool in VBStudio can be used to edit symbols. For information on pipeline
            ' symbols that create and delete outputs, look at any of the reducer assemblies, such
            ' as the EccentricReducerAttachment assembly.
            symbolGeometryHelper = New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper

            ' transform2 holds each shape's final placement. The other matrices are base frames
            ' that transform2 is composed with.
            Dim transform2 As New Matrix4X4
            Dim transformCS As New Matrix4X4

            'Mountting Bolt Cylinder Coordinate Systems
            Dim transformCS1 As New Matrix4X4
            Dim transformBC1 As New Matrix4X4
            Dim transformBC2 As New Matrix4X4
            Dim transformBC3 As New Matrix4X4
            Dim transformBC4 As New Matrix4X4

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)

            ' With zero offset and zero angles, GetTransformationMatrix gives w = 1 and x = y = z
            ' = 0, which is the identity. Multiplying by transformCS therefore leaves each
            ' transform2 unchanged.
            transformCS = GetTransformationMatrix(posOffset, posAngle)

            ' Write Enclosure Geometry

            If DimA.Value * 0.45 > 0 Then
                ' BodyBox1's profile lies in local YZ and is swept along local +X by 0.45*DimA.
                ' The half-turn about Y reverses X, so starting from the offset -0.15*DimA the
                ' solid runs to -0.6*DimA. With the default DimA = 0.25527, that is about -0.0383
                ' to -0.1532.
                posOffset = New Vector(-DimA.Value * 0.15, 0, 0)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformCS * transform2

                ' The helper's active matrix is reset to a new Matrix4X4 before each shape, so
                ' placement comes from the Transform call that follows rather than from state left
                ' by an earlier block.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New System.Collections.ObjectModel.Collection(Of Position)
                ' The fifth point repeats the first, closing the line string before it is
                ' projected. The half-widths are 0.8*DimC/2 in Y and 0.9*DimE/2 in Z.
                positions.Add(New Position(0, -((DimC.Value * 0.8) / 2), -((DimE.Value * 0.9) / 2), False))
                positions.Add(New Position(0, ((DimC.Value * 0.8) / 2), -((DimE.Value * 0.9) / 2), False))
                positions.Add(New Position(0, ((DimC.Value * 0.8) / 2), ((DimE.Value * 0.9) / 2), False))
                positions.Add(New Position(0, -((DimC.Value * 0.8) / 2), ((DimE.Value * 0.9) / 2), False))
                positions.Add(New Position(0, -((DimC.Value * 0.8) / 2), -((DimE.Value * 0.9) / 2), False))
                geom3d = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimA.Value * 0.45, True)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("BodyBox1") = geom3d
            End If

            ' Write Enclosure Mounting Geometry

            If DimA.Value * 0.15 > 0 Then
                ' BodyBox2 uses the full DimC by DimE profile. Swept 0.15*DimA and reversed by the
                ' Y half-turn, it spans X from -0.6*DimA to -0.75*DimA, directly behind BodyBox1.
                posOffset = New Vector(-DimA.Value * 0.6, 0, 0)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformCS * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New System.Collections.ObjectModel.Collection(Of Position)
                positions.Add(New Position(0, -DimC.Value / 2, -DimE.Value / 2, False))
                positions.Add(New Position(0, DimC.Value / 2, -DimE.Value / 2, False))
                positions.Add(New Position(0, DimC.Value / 2, DimE.Value / 2, False))
                positions.Add(New Position(0, -DimC.Value / 2, DimE.Value / 2, False))
                positions.Add(New Position(0, -DimC.Value / 2, -DimE.Value / 2, False))
                geom3d = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("BodyBox2") = geom3d
            End If

            'Mounting hole indentation

            If DimA.Value * 0.2 > 0 Then
                ' BodyBox3's center is at X = -0.6*DimA + 0.025*DimA = -0.575*DimA, Y = DimC/2
                ' (the side of BodyBox2) and Z = -0.075*DimE + 0.425*DimE = 0.35*DimE. With its
                ' 0.15*DimE tall profile, the outer edge reaches 0.425*DimE, which is 0.85*DimE/2.
                ' The default DimE = 0.592074 puts the center near Z = 0.2072.
                posOffset = New Vector(-DimA.Value * 0.6 + DimA.Value * 0.025, DimC.Value / 2, -DimE.Value * 0.15 / 2 + DimE.Value * 0.85 / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformCS * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New System.Collections.ObjectModel.Collection(Of Position)
                positions.Add(New Position(0, -((DimC.Value * 0.1) / 2), -((DimE.Value * 0.15) / 2), False))
                positions.Add(New Position(0, ((DimC.Value * 0.1) / 2), -((DimE.Value * 0.15) / 2), False))
                positions.Add(New Position(0, ((DimC.Value * 0.1) / 2), ((DimE.Value * 0.15) / 2), False))
                positions.Add(New Position(0, -((DimC.Value * 0.1) / 2), ((DimE.Value * 0.15) / 2), False))
                positions.Add(New Position(0, -((DimC.Value * 0.1) / 2), -((DimE.Value * 0.15) / 2), False))
                geom3d = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimA.Value * 0.2, True)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("BodyBox3") = geom3d
            End If

            If DimA.Value * 0.2 > 0 Then
                ' BodyBox4 mirrors BodyBox3 in Z: the same two terms with their signs swapped give
                ' Z = -0.35*DimE.
                posOffset = New Vector(-DimA.Value * 0.6 + DimA.Value * 0.025, DimC.Value / 2, DimE.Value * 0.15 / 2 - DimE.Value * 0.85 / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformCS * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New System.Collections.ObjectModel.Collection(Of Position)
                positions.Add(New Position(0, -((DimC.Value * 0.1) / 2), -((DimE.Value * 0.15) / 2), False))
                positions.Add(New Position(0, ((DimC.Value * 0.1) / 2), -((DimE.Value * 0.15) / 2), False))
                positions.Add(New Position(0, ((DimC.Value * 0.1) / 2), ((DimE.Value * 0.15) / 2), False))
                positions.Add(New Position(0, -((DimC.Value * 0.1) / 2), ((DimE.Value * 0.15) / 2), False))
                positions.Add(New Position(0, -((DimC.Value * 0.1) / 2), -((DimE.Value * 0.15) / 2), False))
                geom3d = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimA.Value * 0.2, True)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("BodyBox4") = geom3d
            End If

            'Right Handed Trapazoid Assembly

            Dim drawPrism1 As Boolean = True
            ' BodyPrism1 is placed at -0.05*DimA. The last length passed to the helper, 0.1*DimA,
            ' is the X gap between that point and BodyBox1's start at -0.15*DimA.
            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, System.Math.PI, 0)

            transform2 = GetTransformationMatrix(posOffset, posAngle)
            transform2 = transformCS * transform2

            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
            ' The second size pair, 0.8*DimC by 0.9*DimE, equals BodyBox1's profile, while the
            ' first pair is smaller at 0.7*DimC by 0.85*DimE.
            geom3d = symbolGeometryHelper.CreateTrapezoid(MyBase.OccurrenceConnection, DimC.Value * 0.7, DimE.Value * 0.85, DimC.Value * 0.8, DimE.Value * 0.9, DimA.Value * 0.1, True)
            ' The fixed matrix is a cyclic permutation of the three axes that reorients the
            ' helper's trapezoid. It is multiplied into transform2 so that one Transform call
            ' applies both.
            geom3d.Transform(transform2 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("BodyPrism1") = geom3d

            Dim drawPrism2 As Boolean = True
            ' BodyPrism2 starts at -0.75*DimA, where BodyBox2 ends. Its first size pair is
            ' 0.8*DimC by 0.9*DimE and its second is 0.75*DimC by 0.875*DimE.
            posOffset = New Vector(-DimA.Value * 0.75, 0, 0)
            posAngle = New Vector(0, System.Math.PI, 0)

            transform2 = GetTransformationMatrix(posOffset, posAngle)
            transform2 = transformCS * transform2

            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
            geom3d = symbolGeometryHelper.CreateTrapezoid(MyBase.OccurrenceConnection, DimC.Value * 0.8, DimE.Value * 0.9, DimC.Value * 0.75, DimE.Value * 0.875, DimA.Value * 0.1, True)
            geom3d.Transform(transform2 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("BodyPrism2") = geom3d

            ' The conduit length DimE*0.4625 + DimE/2 = 0.9625*DimE is the Z distance from cable
            ' port 1 (Z = 0.4625*DimE) to cable port 2 (Z = -DimE/2).
            If DimE.Value * 0.4625 + DimE.Value / 2 > 0 Then
                ' These are the same offset and angle that EvaluateCablePort1 uses, so the conduit
                ' cylinder shares its placement with cable port 1.
                posOffset = New Vector(-DimF.Value, 0, DimE.Value * 0.925 / 2)
                posAngle = New Vector(0, System.Math.PI / 2, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformCS * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimConDia.Value / 2, DimE.Value * 0.4625 + DimE.Value / 2)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("ConduitCylinder1") = geom3d
            End If

            'Mountting Bolt/Box 1

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS1 = GetTransformationMatrix(posOffset, posAngle)

            If DimA.Value * 0.05 > 0 Then
                ' Bolt1 has radius DimBoltDia/2 and length 0.05*DimA and sits at Y = -DimB/2, Z =
                ' DimD/2. With the defaults, that is about Y = -0.1897 and Z = 0.1461.
                posOffset = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformCS1 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("Bolt1") = geom3d
            End If

            ' This guard tests the box's own sweep, 0.2*DimB, rather than DimA like the
            ' neighbouring bolt blocks, so the box and the bolts are skipped independently.
            If DimB.Value * 0.2 > 0 Then
                posOffset = New Vector(-DimA.Value * 0.05 / 2, -DimB.Value / 2, DimD.Value / 2)
                ' A quarter turn about Z sends local X to +Y and local Y to -X. The mounting box
                ' is therefore swept along +Y, its 0.05*DimA width lies along X, and its
                ' 6*DimBoltDia height lies along Z. The X offset of -0.025*DimA is half that
                ' width.
                posAngle = New Vector(0, 0, (System.Math.PI / 2))

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformCS1 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                positions = New System.Collections.ObjectModel.Collection(Of Position)
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.05) / 2), ((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), ((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                geom3d = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimB.Value * 0.2, True)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("MountBox1") = geom3d
            End If

            If DimA.Value * 0.05 > 0 Then
                posOffset = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformCS1 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                ' MountCylinder1 reuses Bolt1's placement and length but has a radius of
                ' 3*DimBoltDia, matching the mounting box's 6*DimBoltDia height.
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, (DimBoltDia.Value * 6) / 2, DimA.Value * 0.05)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("MountCylinder1") = geom3d
            End If

            'Mountting Bolt/Box 2

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, System.Math.PI, 0)
            ' Each later bolt group repeats the same three shapes with the same local offsets and
            ' changes only the base matrix. transformBC1 is a half-turn about Y, reversing X and
            ' Z, with an X shift of -0.05*DimA, equal to the bolt length.
            transformBC1 = GetTransformationMatrix(posOffset, posAngle)

            If DimA.Value * 0.05 > 0 Then
                posOffset = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC1 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("Bolt2") = geom3d
            End If

            If DimB.Value * 0.2 > 0 Then
                posOffset = New Vector(-DimA.Value * 0.05 / 2, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, 0, (System.Math.PI / 2))

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC1 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                positions = New System.Collections.ObjectModel.Collection(Of Position)
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.05) / 2), ((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), ((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                geom3d = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimB.Value * 0.2, True)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("MountBox2") = geom3d
            End If

            If DimA.Value * 0.05 > 0 Then
                posOffset = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC1 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, (DimBoltDia.Value * 6) / 2, DimA.Value * 0.05)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("MountCylinder2") = geom3d
            End If

            'Mountting Bolt/Box 3

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, 0, System.Math.PI)
            ' transformBC2 is a half-turn about Z (w = 0, z = 1), which reverses X and Y, plus the
            ' same -0.05*DimA X shift.
            transformBC2 = GetTransformationMatrix(posOffset, posAngle)

            If DimA.Value * 0.05 > 0 Then
                posOffset = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC2 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("Bolt3") = geom3d
            End If

            If DimB.Value * 0.2 > 0 Then
                posOffset = New Vector(-DimA.Value * 0.05 / 2, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, 0, (System.Math.PI / 2))

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC2 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                positions = New System.Collections.ObjectModel.Collection(Of Position)
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.05) / 2), ((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), ((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                geom3d = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimB.Value * 0.2, True)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("MountBox3") = geom3d
            End If

            If DimA.Value * 0.05 > 0 Then
                posOffset = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC2 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, (DimBoltDia.Value * 6) / 2, DimA.Value * 0.05)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("MountCylinder3") = geom3d
            End If

            'Mountting Bolt/Box 4

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, System.Math.PI, System.Math.PI)
            ' For transformBC3, Y = Z = PI combine into a half-turn about X, reversing Y and Z,
            ' with no shift.
            transformBC3 = GetTransformationMatrix(posOffset, posAngle)

            If DimA.Value * 0.05 > 0 Then
                posOffset = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC3 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimA.Value * 0.05)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("Bolt4") = geom3d
            End If

            If DimB.Value * 0.2 > 0 Then
                posOffset = New Vector(-DimA.Value * 0.05 / 2, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, 0, (System.Math.PI / 2))

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC3 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                positions = New System.Collections.ObjectModel.Collection(Of Position)
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.05) / 2), ((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), ((DimBoltDia.Value * 6) / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.05) / 2), -((DimBoltDia.Value * 6) / 2), False))
                geom3d = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimB.Value * 0.2, True)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("MountBox4") = geom3d
            End If

            If DimA.Value * 0.05 > 0 Then
                posOffset = New Vector(0, -DimB.Value / 2, DimD.Value / 2)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC3 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, (DimBoltDia.Value * 6) / 2, DimA.Value * 0.05)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("MountCylinder4") = geom3d
            End If

            'Switch Box Geometry
            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            ' transformBC4 is again the identity, so the switch shapes are placed by their own
            ' offsets alone.
            transformBC4 = GetTransformationMatrix(posOffset, posAngle)

            If DimC.Value * 0.45 > 0 Then
                ' SwitchBox1 sits at X = 0.05*DimA - DimA = -0.95*DimA. The -PI/2 turn about Z
                ' sends local X to -Y and local Y to +X. The box is therefore swept 0.45*DimC
                ' along -Y, its 0.1*DimA width spans X from -DimA to -0.9*DimA, and its height is
                ' DimConDia/2.
                posOffset = New Vector((DimA.Value * 0.1) / 2 - DimA.Value, 0, 0)
                posAngle = New Vector(0, 0, (-System.Math.PI / 2))

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC4 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                positions = New System.Collections.ObjectModel.Collection(Of Position)
                positions.Add(New Position(0, -((DimA.Value * 0.1) / 2), -((DimConDia.Value / 2) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.1) / 2), -((DimConDia.Value / 2) / 2), False))
                positions.Add(New Position(0, ((DimA.Value * 0.1) / 2), (DimConDia.Value / 2 / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.1) / 2), (DimConDia.Value / 2 / 2), False))
                positions.Add(New Position(0, -((DimA.Value * 0.1) / 2), -((DimConDia.Value / 2) / 2), False))
                geom3d = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimC.Value * 0.45, True)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("SwitchBox1") = geom3d
            End If

            If DimA.Value * 0.15 > 0 Then
                ' SwitchCylinder1 starts at -0.85*DimA with length 0.15*DimA, the distance from
                ' that point to X = -DimA. Its radius is DimConDia/4.
                posOffset = New Vector(-DimA.Value * 0.85, 0, 0)
                posAngle = New Vector(0, System.Math.PI, 0)

                transform2 = GetTransformationMatrix(posOffset, posAngle)
                transform2 = transformBC4 * transform2

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, (DimConDia.Value / 2) / 2, DimA.Value * 0.15)
                geom3d.Transform(transform2)
                SimplePhysical.Outputs("SwitchCylinder1") = geom3d
            End If


            'Mountting Bolt Cylinder Coordinate Systems
            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, System.Math.PI, 0)
            transformBC1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, 0, System.Math.PI)
            transformBC2 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, System.Math.PI, System.Math.PI)
            transformBC3 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformBC4 = GetTransformationMatrix(posOffset, posAngle)


            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, System.Math.PI, 0)
            transformBC1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, 0, System.Math.PI)
            transformBC2 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, System.Math.PI, System.Math.PI)
            transformBC3 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformBC4 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, System.Math.PI, 0)
            transformBC1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, 0, System.Math.PI)
            transformBC2 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, System.Math.PI, System.Math.PI)
            transformBC3 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformBC4 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, System.Math.PI, 0)
            transformBC1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, 0, System.Math.PI)
            transformBC2 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, System.Math.PI, System.Math.PI)
            transformBC3 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformBC4 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformCS1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, System.Math.PI, 0)
            transformBC1 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(-DimA.Value * 0.05, 0, 0)
            posAngle = New Vector(0, 0, System.Math.PI)
            transformBC2 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, System.Math.PI, System.Math.PI)
            transformBC3 = GetTransformationMatrix(posOffset, posAngle)

            posOffset = New Vector(0, 0, 0)
            posAngle = New Vector(0, 0, 0)
            transformBC4 = GetTransformationMatrix(posOffset, posAngle)

        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace, so the failure reaches the caller unchanged.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The three output blocks share one rule. An output the user has deleted is left alone. A
    ''' missing output is created, and its Create function also evaluates it. An existing output is
    ''' re-placed only if the user has not taken control of its behavior. CanDeleteIndependently is
    ''' then set to that same user-control flag.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            _equipment = Me.Occurrence

            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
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

            ' Evaluate each of the additional interface
            EvaluateWeightCG(MyBase.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Builds cable port 1 from the occurrence's part number, port index 1 and the equipment, sets
    ''' its reference geometry, then places it through EvaluateCablePort1 so that a new port is
    ''' positioned at once.
    ''' </summary>
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim cablePort As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        CreateCablePort1 = cablePort
        ' Assigning to the function name sets the return value. The same object is then passed to
        ' the evaluator, which updates it before it is returned.
        EvaluateCablePort1(CreateCablePort1)
    End Function
    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort
        cablePort = businessObject
        ' The placement type is a cast integer and is set again on every evaluation.
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim posOffset As Vector
        Dim posAngle As Vector
        ' This matches ConduitCylinder1's placement: X = -DimF and Z = 0.925*DimE/2 = 0.4625*DimE.
        ' With the defaults, that is about (-0.0889, 0, 0.2738).
        posOffset = New Vector(-DimF.Value, 0, DimE.Value * 0.925 / 2)
        posAngle = New Vector(0, System.Math.PI / 2, 0)
        ' The solids are not composed with _equipment.Matrix, but the port is, so its location and
        ' normal come out in the equipment's placed frame. The quarter turn about Y maps local X
        ' to (0, 0, -1), so tm.XAxis, used as the normal, points along the equipment's -Z.
        Dim tm As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(posOffset, posAngle), Matrix4X4)
        cablePort.Location = tm.Origin
        cablePort.NormalVector = tm.XAxis
    End Sub
    Private Function CreateCablePort2() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim cablePort As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output

        CreateCablePort2 = cablePort
        EvaluateCablePort2(CreateCablePort2)
    End Function
    Private Sub EvaluateCablePort2(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort
        cablePort = businessObject
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim posOffset As Vector
        Dim posAngle As Vector
        ' Port 2 differs from port 1 only in Z = -DimE/2, about -0.2960 with the default DimE, the
        ' other end of the conduit's 0.9625*DimE length. Its normal again follows the equipment's
        ' -Z.
        posOffset = New Vector(-DimF.Value, 0, -DimE.Value / 2)
        posAngle = New Vector(0, System.Math.PI / 2, 0)
        Dim tm As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(posOffset, posAngle), Matrix4X4)
        cablePort.Location = tm.Origin
        cablePort.NormalVector = tm.XAxis
    End Sub
    ''' <summary>
    ''' Creates the datum shape at the symbol origin, passing the aspect id and axis direction as
    ''' cast integers. It then runs EvaluateDatumPoint1, so a new datum and a re-evaluated one end
    ''' up positioned the same way.
    ''' </summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim pos As New Position(0, 0, 0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", _
            CType(256, AspectID), CType(0, Ingr.SP3D.Equipment.Middle.Services.AxisDirection), _
            pos, False)
        CreateDatumPoint1 = shape
        EvaluateDatumPoint1(CreateDatumPoint1)
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim GenericShape As Ingr.SP3D.Equipment.Middle.GenericShape = businessObject
        Dim pos As New Position(0, 0, 0)
        ' Sets the shape at (0, 0, 0) relative to its parent on every evaluation, so the datum
        ' stays at the equipment's origin.
        SetChildPositonRelativeToParent(GenericShape, pos)
    End Sub
    ''' <summary>
    ''' Returns the arctangent of d in radians, in the range -PI/2 to PI/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function
    ''' <summary>
    ''' ICustomWeightCG entry point. EvaluateAssembly calls it last, passing the occurrence, after
    ''' all three outputs have been handled.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
