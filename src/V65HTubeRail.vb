' Generates the geometry of an equipment symbol from dimension inputs: two stacked vertical
' cylinders, two identical clamp sets built from plates, hexagonal prisms, partial tori and rod
' cylinders, and an optional top group with a base block, a tilting arm, a round head and two
' tapered hinges. ConstructOutputs builds each solid in its own local frame and positions it with
' a product of matrices from GetTransformationMatrix. The shared clamp-start matrix is always the
' left factor of that product, and each positioned solid is stored by name in the Physical aspect.
' Most parts are guarded by a dimension test, so the set of outputs depends on the inputs.
' EvaluateAssembly runs separately: it caches the occurrence as the equipment, then creates or
' refreshes a datum point at the origin and a cable port whose position repeats the clamp
' arithmetic.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.ReferenceData.Middle
Imports System.Math
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' Physical outputs are written into SimplePhysical by name only when their guards pass, so which
''' outputs exist varies with the input values. The input indices below run from 1 through 22 with
''' no gaps.
''' </summary>
<CacheOption(CacheOptionType.NonCached), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class V65HTubeRail
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Assigned from Occurrence at the start of EvaluateAssembly. CreateCablePort1 reads its part
    ''' number and EvaluateCablePort1 reads its matrix, so both must run after that assignment.
    ''' </summary>
    Private _equipment As Equipment

    '   Equipment Input Parameters

    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    '   Dimensional Input Parameters

    <InputDouble(2, "DimAPDia", "Adjustable Pole Diameter", 0.0381)> _
    Public DimAPDia As InputDouble
    ''' <summary>
    ''' Width of the arm cross-section. ArmLower and Arm both extrude a rectangle DimArmWid wide,
    ''' centred on the local Y axis.
    ''' </summary>
    <InputDouble(3, "DimArmWid", "Arm Width", 0.088646)> _
    Public DimArmWid As InputDouble
    ''' <summary>
    ''' Besides sizing the bottom cylinder, this drives the pole-side clamp: legs 1, 2, 5 and 6 sit
    ''' at Y = ±(DimBPDia + DimUBDia) / 2, which is ±0.03048 with the defaults, and the plates start
    ''' at the pole surface X = -DimBPDia / 2.
    ''' </summary>
    <InputDouble(4, "DimBPDia", "Bottom Pole Diameter", 0.0508)> _
    Public DimBPDia As InputDouble
    ''' <summary>
    ''' Height at which the upper cylinder starts. Added to DimAPLen, it gives the height of the top
    ''' group. A value of 0 or less suppresses only the bottom cylinder.
    ''' </summary>
    <InputDouble(5, "DimBPLen", "Bottom Pole Length", 1.64592)> _
    Public DimBPLen As InputDouble
    ''' <summary>
    ''' The side of each mounting plate's cross-section perpendicular to its thickness. All four
    ''' plates extrude a DimClampThk by DimClampH rectangle.
    ''' </summary>
    <InputDouble(6, "DimClampH", "Clamp Height", 0.0508)> _
    Public DimClampH As InputDouble
    ''' <summary>
    ''' Extrusion length of mounting plates 1 and 3. With the defaults the plate runs from Y =
    ''' 0.04572 to 0.04572 - 0.1778 = -0.13208, exactly where the cross plate's thickness begins.
    ''' </summary>
    <InputDouble(7, "DimClampL", "Clamp Length", 0.1778)> _
    Public DimClampL As InputDouble
    ''' <summary>
    ''' Plate thickness and hexagonal prism depth. Each U-bolt leg is also lengthened by six times
    ''' this value. Zero or less removes all eight hex prisms but none of the legs.
    ''' </summary>
    <InputDouble(8, "DimClampThk", "Clamp Thickness", 0.00508)> _
    Public DimClampThk As InputDouble
    ''' <summary>
    ''' Extrusion length of mounting plates 2 and 4, and a term in the X offsets of legs 3, 4, 7 and
    ''' 8 and of hex prisms 5 to 8.
    ''' </summary>
    <InputDouble(9, "DimClampW", "Clamp Width", 0.1016)> _
    Public DimClampW As InputDouble
    ''' <summary>
    ''' Arm tilt in radians, applied as a rotation of -DimTHatAngle about Y at the arm start. Local
    ''' X then maps to (cos, 0, sin) of the angle, so a positive value raises the arm's far end.
    ''' </summary>
    <InputDouble(10, "DimTHatAngle", "Top Hat Angle", 0)> _
    Public DimTHatAngle As InputDouble
    ''' <summary>
    ''' Drives the sizes at the top. ArmLower is 4/3 of this value tall, Arm is one value tall, the
    ''' head cylinder is one value long, and the hinges are placed and sized from quarters of it. A
    ''' value of 0 or less removes only the head.
    ''' </summary>
    <InputDouble(11, "DimTHatDep", "Top Hat Depth", 0.045212)> _
    Public DimTHatDep As InputDouble
    ''' <summary>
    ''' Read only by the hinge outer profile, which lies (DimTHatWid - DimHeadDia) / 2 plus 1% of
    ''' the head radius away from the hinge origin.
    ''' </summary>
    <InputDouble(12, "DimTHatWid", "Top Hat Width", 0.295148)> _
    Public DimTHatWid As InputDouble
    ''' <summary>
    ''' Head cylinder diameter. Both hinges sit at Y = ±0.99 of its radius, which puts them just
    ''' inside the head rim.
    ''' </summary>
    <InputDouble(13, "DimHeadDia", "Head Diameter", 0.258572)> _
    Public DimHeadDia As InputDouble
    ''' <summary>
    ''' Measured from the pole axis. The arm starts at X = -0.030607 and has length DimHToPole +
    ''' 0.030607, and the head uses the same offset, so before tilt the head axis lands exactly
    ''' DimHToPole from the pole axis.
    ''' </summary>
    <InputDouble(14, "DimHToPole", "Head to Pole Center", 0.24765)> _
    Public DimHToPole As InputDouble
    <InputDouble(15, "DimLFLen", "Light Fixture Length", 0.407162)> _
    Public DimLFLen As InputDouble
    ''' <summary>
    ''' Diameter of the second tube held by legs 3, 4, 7 and 8. Their X positions differ by
    ''' DimTubeDia + DimUBDia (0.04826 with the defaults), which matches the centre-circle diameter
    ''' of tori 2 and 4.
    ''' </summary>
    <InputDouble(16, "DimTubeDia", "Handrail Tube Diameter", 0.0381)> _
    Public DimTubeDia As InputDouble
    ''' <summary>
    ''' U-bolt rod diameter. Legs and tori use half of it as tube radius, hex prisms use it as
    ''' circumradius, and twice it is added to most clamp offsets.
    ''' </summary>
    <InputDouble(17, "DimUBDia", "U-Bolt Diameter", 0.01016)> _
    Public DimUBDia As InputDouble
    ''' <summary>
    ''' Acts as a flag: any non-zero value enables ArmLower, Arm, the head and both hinges, and 0
    ''' suppresses all of them.
    ''' </summary>
    <InputDouble(18, "DimTopHat", "Top Hat", 1)> _
    Public DimTopHat As InputDouble
    ''' <summary>
    ''' Length of the upper cylinder, which starts at height DimBPLen. A value of 0 or less omits
    ''' the cylinder, but DimBPLen + DimAPLen still sets the height of the top group.
    ''' </summary>
    <InputDouble(19, "DimAPLen", "Adjustable Pole Length", 1.09728)> _
    Public DimAPLen As InputDouble
    ''' <summary>
    ''' Height input for the first clamp set. It appears as +DimClOff1 in the first clamp offset and
    ''' as -DimClOff1 in the clamp start and the cable port, so the two Z terms cancel for that set.
    ''' </summary>
    <InputDouble(20, "DimClOff1", "Clamp Offset 1", 0.508)> _
    Public DimClOff1 As InputDouble
    ''' <summary>
    ''' Height input for the second clamp set. Its parts differ from the first set's only by this Z
    ''' translation, which puts the sets 1.27 - 0.508 = 0.762 apart with the defaults.
    ''' </summary>
    <InputDouble(21, "DimClOff2", "Clamp Offset 2", 1.27)> _
    Public DimClOff2 As InputDouble
    ''' <summary>
    ''' Rotation in radians about Z, applied through macrixHatStart to the whole top group. The
    ''' poles and clamps do not turn with it.
    ''' </summary>
    <InputDouble(22, "DimPoleRot", "Pole Rotation Angle", 0)> _
    Public DimPoleRot As InputDouble

    '   Output Physical Aspect

    '   Datum Points
    <AssemblyOutput(1, "DatumPoint1"),
    CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.SetOnOutput)> _
    Public DatumPoint1 As AssemblyOutput

    '   Cable Ports
    <AssemblyOutput(2, "CablePort1"),
    CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.SetOnUsage)> _
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Every solid created in ConstructOutputs is stored in this aspect's Outputs collection under
    ''' a fixed name, so renaming an output string changes which aspect output it fills.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Holds a snapshot of a PipePortDef as plain fields, filled once by the constructor.
    ''' </summary>
    Private Class PipingPort
        Public EndPractice, EndPreparation, EndStandard As Int64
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
        ''' Copies each field one to one from the definition, except FlangeProjection and
        ''' SeatingDepth, which depend on the termination class.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only termination class 5 takes FlangeProjection and SeatingDepth from the
            ' definition; every other class gets 0 for both. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth always keep the raw values.
            If (pipePortDef.TerminationClass = 5) Then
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
            ' The NPD value is split into its size and its unit string, both read from the same
            ' NPD object.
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

    '------------------------------------------------------------------------------------
    ' Get Matrix for Transformation
    '------------------------------------------------------------------------------------
    Private Function GetTransformationMatrix(ByVal translation As Vector,
                                               ByVal eulerAngles As Vector)

        ' The function has no As clause, so it returns Object; callers store the result in a
        ' Matrix4X4 variable or convert it with CType. Half angles are needed because the rotation
        ' is first built as a unit quaternion from the X, Y and Z Euler angles.
        Dim SY As Double = [Sin](eulerAngles.Y / 2)
        Dim CY As Double = [Cos](eulerAngles.Y / 2)
        Dim SZ As Double = [Sin](eulerAngles.Z / 2)
        Dim CZ As Double = [Cos](eulerAngles.Z / 2)
        Dim SX As Double = [Sin](eulerAngles.X / 2)
        Dim CX As Double = [Cos](eulerAngles.X / 2)
        ' Example: angles (0, -PI/2, 0) give qw = 0.7071, qy = -0.7071 and qx = qz = 0, so
        ' elements 0-2 become (0, 0, 1) and the local X axis is turned onto +Z. Angles (0, 0,
        ' t) give elements 0-2 = (cos t, sin t, 0).
        Dim CYCZ As Double = CY * CZ
        Dim SYSZ As Double = SY * SZ
        ' This is the Euler-to-quaternion product with Z applied last, then Y, then X. Because qw²
        ' + qx² + qy² + qz² is 1, the matrix below is a pure rotation with no scaling.
        Dim qx As Double = SX * CYCZ - CX * SYSZ
        Dim qy As Double = CX * SY * CZ + SX * CY * SZ
        Dim qz As Double = CX * CY * SZ - SX * SY * CZ
        Dim qw As Double = CX * CYCZ + SX * SYSZ

        Dim ResultMatrix As New Matrix4X4()
        ' The diagonal uses qw² + qx² - qy² - qz², which equals 1 - 2(qy² + qz²) for a unit
        ' quaternion.
        ResultMatrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        ResultMatrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        ResultMatrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        ' Elements 3, 7 and 11 stay 0 and element 15 is 1, which keeps the result a rigid
        ' placement.
        ResultMatrix.SetIndexValue(3, 0)

        ' Elements 4-6 are the image of local Y. For angles (0, 0, -PI/2) they come out as (1, 0,
        ' 0), which is how mounting plates 1 and 3 turn their thickness onto X.
        ResultMatrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        ResultMatrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        ResultMatrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        ResultMatrix.SetIndexValue(7, 0)

        ' Elements 8-10 are the image of local Z. For angles (0, -PI/2, 0) they come out as (-1,
        ' 0, 0).
        ResultMatrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        ResultMatrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        ResultMatrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        ResultMatrix.SetIndexValue(11, 0)

        ' The translation goes in elements 12-14 and is not affected by the angles, so each part
        ' is rotated about its own local origin and then moved.
        ResultMatrix.SetIndexValue(12, translation.X)
        ResultMatrix.SetIndexValue(13, translation.Y)
        ResultMatrix.SetIndexValue(14, translation.Z)
        ResultMatrix.SetIndexValue(15, 1)

        Return ResultMatrix

    End Function

    ''' <summary>
    ''' Rebuilds all physical outputs from the current inputs each time it runs. Each part comes
    ''' from the helper, a Projection3d or a Ruled3d, and Transform places it with a chain whose
    ''' leftmost factor is macrixClampStart.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' Any exception is caught at the end and rethrown unchanged, so a failure in one primitive
        ' stops the whole method.
        Try
            '----------------------------------------------------------------------
            ' HELPER DECLARATIONS
            '-----------------------------------
            Dim oSymbolGeomHelper As SymbolGeometryHelper
            Dim oVector As Vector
            '-----------------------------------
            ' Variable Declarations
            '-----------------------------------
            Dim PBasePoints As Collection(Of Position)
            ' Points is reused by every hex prism and both hinges, and PBasePoints by each top
            ' block. Each block assigns a new collection before adding points.
            Dim PLnString As LineString3d
            Dim PGeom3d As Geometry3d
            Dim Points As Collection(Of Position)
            '-----------------------------------
            ' INITIALIZE VARIABLES
            '-----------------------------------
            oSymbolGeomHelper = New SymbolGeometryHelper

            ' macrixClamp and macrixHat are shared by all clamp parts and all top parts. Each
            ' block reassigns them completely before calling Transform, so no placement carries
            ' over from the previous part.
            Dim macrixPole As New Matrix4X4
            Dim macrixClampStart As New Matrix4X4
            Dim macrixClamp As New Matrix4X4
            Dim macrixClampOffset1 As New Matrix4X4
            Dim macrixClampOffset2 As New Matrix4X4
            Dim macrixHatStart As New Matrix4X4
            Dim macrixArmStart As New Matrix4X4
            Dim macrixHat As New Matrix4X4

            'Pole base placement

            oVector = New Vector(-DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimTubeDia.Value / 2, DimClampW.Value - DimTubeDia.Value * 0.5, -DimClOff1.Value)
            ' The clamp start has no rotation and a translation of (-DimClampL + DimBPDia/2 +
            ' 2*DimUBDia - DimTubeDia/2, DimClampW - DimTubeDia/2, -DimClOff1), which is
            ' (-0.15113, 0.08255, -0.508) with the defaults. Every later placement is multiplied
            ' by it on the left, so changing it moves the whole symbol.
            Dim ev1 As New Vector(0, 0, 0)
            macrixClampStart = GetTransformationMatrix(oVector, ev1)

            'Adjustable Pole

            If DimAPLen.Value > 0.0 Then

                ' The upper cylinder starts DimBPLen above the bottom cylinder's start, which
                ' makes it continue from the bottom cylinder's end.
                oVector = New Vector(0, 0, DimBPLen.Value)
                ' The -PI/2 rotation about Y turns local X onto +Z, so a solid built along local X
                ' stands vertical.
                Dim ev2 As New Vector(0, -PI / 2, 0)
                macrixPole = GetTransformationMatrix(oVector, ev2)

                ' Matrix products do not commute. The clamp-start matrix stays on the left here
                ' and in every later chain.
                macrixPole = macrixClampStart * macrixPole

                ' The helper's active matrix is reset before each primitive, so placement comes
                ' only from the explicit Transform that follows.
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimAPDia.Value / 2, DimAPLen.Value)
                PGeom3d.Transform(macrixPole)
                ' This output is assigned only when DimAPLen is greater than 0; otherwise the name
                ' is left unset.
                SimplePhysical.Outputs("AdjustablePole") = PGeom3d

            End If

            'Bottom Pole
            If DimBPLen.Value > 0.0 Then

                ' A zero translation puts the bottom cylinder at the clamp-start origin, with the
                ' same vertical turn as the upper cylinder.
                oVector = New Vector(0, 0, 0)
                Dim ev2 As New Vector(0, -PI / 2, 0)
                macrixPole = GetTransformationMatrix(oVector, ev2)

                macrixPole = macrixClampStart * macrixPole

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBPDia.Value / 2, DimBPLen.Value)
                PGeom3d.Transform(macrixPole)
                SimplePhysical.Outputs("BottomPole") = PGeom3d

            End If

            ' Clamp Offset 1

            oVector = New Vector(0, 0, DimClOff1.Value)
            ' This offset is shared by every part of the first clamp set. Its PI/2 turn about Z
            ' applies to each part's local placement, and its +DimClOff1 pairs with the clamp
            ' start's -DimClOff1.
            Dim ev5 As New Vector(0, 0, PI / 2)
            macrixClampOffset1 = GetTransformationMatrix(oVector, ev5)

            '   End Cap 1

            If DimClampThk.Value > 0.0 Then

                ' Hex prism 1 sits at X = -(DimBPDia/2 + DimClampThk) = -0.03048 with the
                ' defaults, which is the outer face of mounting plate 1. Its Y of +(DimBPDia +
                ' DimUBDia)/2 = 0.03048 matches U-bolt leg 1.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                ' Turning PI about Z sends local X to -X, so the DimClampThk extrusion grows away
                ' from the pole, from -0.03048 to -0.03556.
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)

                ' The part's own placement is composed with the clamp offset first and then with
                ' the clamp start. Keep this order in every clamp block.
                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                'create protruding hex faces
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                ' Seven points trace a hexagon in the local YZ plane with circumradius DimUBDia,
                ' repeating the first vertex to close it. With the defaults the side corners sit
                ' at ±sin(PI/3) × 0.01016 = ±0.008799, giving a width across flats of 0.017598.
                Points = New Collection(Of Position)
                Points.Add(New Position(0, 0, -DimUBDia.Value))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, DimUBDia.Value))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, -DimUBDia.Value))

                ' create projection
                PGeom3d = New Projection3d(New LineString3d(Points), New Vector(1, 0, 0), DimClampThk.Value, True)

                'Transform the Projection geometry
                PGeom3d.Transform(macrixClamp)

                SimplePhysical.Outputs("HexNut1") = PGeom3d
            End If

            '   End Cap 2

            If DimClampThk.Value > 0.0 Then

                ' Mirrors hex prism 1 across Y; only the sign of the Y offset changes, which
                ' matches U-bolt leg 2.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                'create protruding hex faces
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Points = New Collection(Of Position)
                Points.Add(New Position(0, 0, -DimUBDia.Value))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, DimUBDia.Value))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, -DimUBDia.Value))

                PGeom3d = New Projection3d(New LineString3d(Points), New Vector(1, 0, 0), DimClampThk.Value, True)

                'Transform the Projection geometry
                PGeom3d.Transform(macrixClamp)

                SimplePhysical.Outputs("HexNut2") = PGeom3d
            End If

            '   End Cap 5

            If DimClampThk.Value > 0.0 Then

                ' Hex prism 5 shares U-bolt leg 3's X of -0.05715, and its Y is -DimClampL +
                ' DimBPDia/2 + 2*DimUBDia + DimClampThk = -0.127 with the defaults. That Y is the
                ' outer face of mounting plate 2's thickness.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 + DimUBDia.Value / 2 + DimTubeDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 + DimClampThk.Value, 0)
                ' PI/2 about Z sends local X to +Y, so the prism grows from Y = -0.127 to
                ' -0.12192, on the same side as the leg's free end.
                Dim ev3 As New Vector(0, 0, PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                'create protruding hex faces
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Points = New Collection(Of Position)
                Points.Add(New Position(0, 0, -DimUBDia.Value))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, DimUBDia.Value))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, -DimUBDia.Value))

                ' create projection
                PGeom3d = New Projection3d(New LineString3d(Points), New Vector(1, 0, 0), DimClampThk.Value, True)

                'Transform the Projection geometry
                PGeom3d.Transform(macrixClamp)

                SimplePhysical.Outputs("HexNut5") = PGeom3d
            End If

            '   End Cap 6

            If DimClampThk.Value > 0.0 Then

                ' Hex prism 6 takes leg 4's X, which lies DimTubeDia + DimUBDia = 0.04826 further
                ' toward -X than prism 5, and has the same Y.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 - DimTubeDia.Value / 2 - DimUBDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 + DimClampThk.Value, 0)
                Dim ev3 As New Vector(0, 0, PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)

                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                'create protruding hex faces
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Points = New Collection(Of Position)
                Points.Add(New Position(0, 0, -DimUBDia.Value))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, DimUBDia.Value))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, -DimUBDia.Value))

                ' create projection
                PGeom3d = New Projection3d(New LineString3d(Points), New Vector(1, 0, 0), DimClampThk.Value, True)

                'Transform the Projection geometry
                PGeom3d.Transform(macrixClamp)

                SimplePhysical.Outputs("HexNut6") = PGeom3d
            End If

            '   Mounting Plate 1

            If DimClampL.Value > 0.0 Then

                ' Under -PI/2 about Z, the rectangle's thickness axis turns onto +X, so the
                ' thickness spans X = -0.02794 ± 0.00254, from the pole surface at -0.0254 to
                ' -0.03048. The DimClampL extrusion turns onto -Y and runs from 0.04572 to
                ' -0.13208 with the defaults.
                oVector = New Vector(-(DimBPDia.Value + DimClampThk.Value) / 2, DimBPDia.Value / 2 + DimUBDia.Value * 2, 0)
                Dim ev3 As New Vector(0, 0, -PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                ' Five points, the first repeated, close a DimClampThk by DimClampH rectangle
                ' centred on the local origin.
                Dim plateGeom2 As New Collection(Of Position)
                plateGeom2.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                plateGeom2.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                plateGeom2.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                plateGeom2.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                plateGeom2.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                ' create projection
                PGeom3d = New Projection3d(New LineString3d(plateGeom2), New Vector(1, 0, 0), DimClampL.Value, True)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("MountPlateLength1") = PGeom3d

            End If

            '   Mounting Plate 2

            If DimClampW.Value > 0.0 Then

                ' Mounting plate 2 starts at X = -0.03048, the outer face of plate 1, and the PI
                ' turn sends its DimClampW extrusion in -X to -0.13208. Its Y centre of -0.1295
                ' puts its thickness between -0.13208, where plate 1 ends, and -0.127.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 + DimClampThk.Value / 2, 0)
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim plateGeom1 As New Collection(Of Position)
                plateGeom1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                plateGeom1.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                plateGeom1.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                plateGeom1.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                plateGeom1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                ' create projection
                PGeom3d = New Projection3d(New LineString3d(plateGeom1), New Vector(1, 0, 0), DimClampW.Value, True)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("MountPlateWidth1") = PGeom3d

            End If

            '   U-Bolt Torus 1

            oVector = New Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
            ' Torus 1 sits at Y = -(DimBPDia + DimUBDia)/2 with a major radius of (DimBPDia +
            ' DimUBDia)/2 = 0.03048, so its centre-circle diameter equals the 0.06096 gap between
            ' legs 1 and 2. No guard surrounds it, so it is built for any inputs.
            Dim ev3b As New Vector(0, 0, 0)
            macrixClamp = GetTransformationMatrix(oVector, ev3b)
            macrixClamp = macrixClampOffset1 * macrixClamp
            macrixClamp = macrixClampStart * macrixClamp

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            ' Round(180, 1) equals 180, so IIf always passes the first literal as the last
            ' argument and the PI branch is not used. IIf evaluates both branches, and both are
            ' constants here.
            PGeom3d = oSymbolGeomHelper.CreateCircularTorus(OccurrenceConnection, (DimBPDia.Value + DimUBDia.Value) / 2, DimUBDia.Value / 2, (IIf(Round(180, 1) = 180, (3.1433379828417873), (PI))))
            PGeom3d.Transform(macrixClamp)
            SimplePhysical.Outputs("Torus1") = PGeom3d

            '   U-Bolt Torus 2

            oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 + DimUBDia.Value / 2 + DimTubeDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimTubeDia.Value / 2, 0)
            ' Angles (PI, 0, -PI/2) flip the torus about X and turn it a quarter about Z. Its
            ' placement equals leg 3's X and Y, and its centre-circle diameter DimTubeDia +
            ' DimUBDia = 0.04826 equals the X gap from leg 3 to leg 4.
            Dim ev3c As New Vector(PI, 0, -PI / 2)
            macrixClamp = GetTransformationMatrix(oVector, ev3c)
            macrixClamp = macrixClampOffset1 * macrixClamp
            macrixClamp = macrixClampStart * macrixClamp

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            PGeom3d = oSymbolGeomHelper.CreateCircularTorus(OccurrenceConnection, (DimTubeDia.Value + DimUBDia.Value) / 2, DimUBDia.Value / 2, (IIf(Round(180, 1) = 180, (3.1433379828417873), (PI))))
            PGeom3d.Transform(macrixClamp)
            SimplePhysical.Outputs("Torus2") = PGeom3d

            '  U-Bolt Leg 1

            If DimBPDia.Value / 2 + DimClampThk.Value * 6 > (0.0) Then

                ' The guard holds for any positive inputs, and the leg length is the same sum:
                ' 0.0254 + 0.03048 = 0.05588 with the defaults. The PI turn makes the leg grow in
                ' -X from X = 0, passing through plate 1 and hex prism 1.
                oVector = New Vector(0, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("UboltLeg1") = PGeom3d

            End If

            '  U-Bolt Leg 2

            If DimBPDia.Value / 2 + DimClampThk.Value * 6 > (0.0) Then

                ' Leg 2 mirrors leg 1 in Y and pairs with hex prism 2.
                oVector = New Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("UboltLeg2") = PGeom3d

            End If

            '  U-Bolt Leg 3

            If DimTubeDia.Value / 2 + DimClampThk.Value * 6 > (0.0) Then

                ' Leg 3 starts at (-0.05715, -0.15113) with the defaults. PI/2 about Z sends it in
                ' +Y for DimTubeDia/2 + 6*DimClampThk = 0.04953, ending at -0.1016 after passing
                ' through mounting plate 2 and hex prism 5.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 + DimUBDia.Value / 2 + DimTubeDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimTubeDia.Value / 2, 0)
                Dim ev3 As New Vector(0, 0, PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimTubeDia.Value / 2 + DimClampThk.Value * 6)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("UboltLeg3") = PGeom3d

            End If

            '  U-Bolt Leg 4

            If DimTubeDia.Value / 2 + DimClampThk.Value * 6 > (0.0) Then

                ' Leg 4 differs from leg 3 only in X, shifted by -(DimTubeDia + DimUBDia), which
                ' gives -0.10541 with the defaults.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 - DimTubeDia.Value / 2 - DimUBDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimTubeDia.Value / 2, 0)
                Dim ev3 As New Vector(0, 0, PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)

                macrixClamp = macrixClampOffset1 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimTubeDia.Value / 2 + DimClampThk.Value * 6)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("UboltLeg4") = PGeom3d

            End If

            'Clamp Offset 2

            oVector = New Vector(0, 0, DimClOff2.Value)
            ' The second offset has the same PI/2 turn as the first and differs only in Z. The
            ' second-set hex prisms, plates 3 and 4, tori 3 and 4 and legs 5 to 8 repeat the first
            ' set's local placements at this height.
            Dim ev5b As New Vector(0, 0, PI / 2)
            macrixClampOffset2 = GetTransformationMatrix(oVector, ev5b)

            '   End Cap 3

            If DimClampThk.Value > 0.0 Then

                ' Same local placement as hex prism 1, composed with the second clamp offset
                ' instead of the first.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)

                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                'create protruding hex faces
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Points = New Collection(Of Position)
                Points.Add(New Position(0, 0, -DimUBDia.Value))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, DimUBDia.Value))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, -DimUBDia.Value))

                ' create projection
                PGeom3d = New Projection3d(New LineString3d(Points), New Vector(1, 0, 0), DimClampThk.Value, True)

                'Transform the Projection geometry
                PGeom3d.Transform(macrixClamp)

                SimplePhysical.Outputs("HexNut3") = PGeom3d
            End If

            '   End Cap 4

            If DimClampThk.Value > 0.0 Then

                ' Same local placement as hex prism 2, for the second set.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                'create protruding hex faces
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Points = New Collection(Of Position)
                Points.Add(New Position(0, 0, -DimUBDia.Value))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, DimUBDia.Value))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, -DimUBDia.Value))

                ' create projection
                PGeom3d = New Projection3d(New LineString3d(Points), New Vector(1, 0, 0), DimClampThk.Value, True)

                'Transform the Projection geometry
                PGeom3d.Transform(macrixClamp)

                SimplePhysical.Outputs("HexNut4") = PGeom3d

            End If

            '   End Cap 7

            If DimClampThk.Value > 0.0 Then

                ' Same local placement as hex prism 5, for the second set.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 + DimUBDia.Value / 2 + DimTubeDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 + DimClampThk.Value, 0)
                Dim ev3 As New Vector(0, 0, PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                'create protruding hex faces
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Points = New Collection(Of Position)
                Points.Add(New Position(0, 0, -DimUBDia.Value))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, DimUBDia.Value))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, -DimUBDia.Value))

                PGeom3d = New Projection3d(New LineString3d(Points), New Vector(1, 0, 0), DimClampThk.Value, True)

                'Transform the Projection geometry
                PGeom3d.Transform(macrixClamp)

                SimplePhysical.Outputs("HexNut7") = PGeom3d

            End If

            '   End Cap 8

            If DimClampThk.Value > 0.0 Then

                ' Same local placement as hex prism 6, for the second set.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 - DimTubeDia.Value / 2 - DimUBDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 + DimClampThk.Value, 0)
                Dim ev3 As New Vector(0, 0, PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                'create protruding hex faces
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Points = New Collection(Of Position)
                Points.Add(New Position(0, 0, -DimUBDia.Value))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, -Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, DimUBDia.Value))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, DimUBDia.Value / 2))
                Points.Add(New Position(0, Sin(PI / 3) * DimUBDia.Value, -DimUBDia.Value / 2))
                Points.Add(New Position(0, 0, -DimUBDia.Value))

                PGeom3d = New Projection3d(New LineString3d(Points), New Vector(1, 0, 0), DimClampThk.Value, True)

                'Transform the Projection geometry
                PGeom3d.Transform(macrixClamp)

                SimplePhysical.Outputs("HexNut8") = PGeom3d

            End If

            '   Mounting Plate 3

            If DimClampL.Value > 0.0 Then

                ' Same local placement as mounting plate 1 for the second set, with the same
                ' DimClampL guard.
                oVector = New Vector(-(DimBPDia.Value + DimClampThk.Value) / 2, DimBPDia.Value / 2 + DimUBDia.Value * 2, 0)
                Dim ev3 As New Vector(0, 0, -PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim plateGeom4 As New Collection(Of Position)
                plateGeom4.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                plateGeom4.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                plateGeom4.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                plateGeom4.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                plateGeom4.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                ' create projection
                PGeom3d = New Projection3d(New LineString3d(plateGeom4), New Vector(1, 0, 0), DimClampL.Value, True)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("MountPlateLength2") = PGeom3d

            End If

            '   Mounting Plate 4

            If DimClampW.Value > 0.0 Then

                ' Same local placement as mounting plate 2 for the second set, with the same
                ' DimClampW guard.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 + DimClampThk.Value / 2, 0)
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Dim plateGeom3 As New Collection(Of Position)
                plateGeom3.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                plateGeom3.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                plateGeom3.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                plateGeom3.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                plateGeom3.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                ' create projection
                PGeom3d = New Projection3d(New LineString3d(plateGeom3), New Vector(1, 0, 0), DimClampW.Value, True)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("MountPlateWidth2") = PGeom3d

            End If

            '   U-Bolt Torus 3

            oVector = New Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
            ' Torus 3 repeats torus 1's placement and sweep argument under the second clamp offset
            ' and, like torus 1, has no guard.
            Dim ev3e As New Vector(0, 0, 0)
            macrixClamp = GetTransformationMatrix(oVector, ev3e)
            macrixClamp = macrixClampOffset2 * macrixClamp
            macrixClamp = macrixClampStart * macrixClamp

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            PGeom3d = oSymbolGeomHelper.CreateCircularTorus(OccurrenceConnection, (DimBPDia.Value + DimUBDia.Value) / 2, DimUBDia.Value / 2, (IIf(Round(180, 1) = 180, (3.1433379828417873), (PI))))
            PGeom3d.Transform(macrixClamp)
            SimplePhysical.Outputs("Torus3") = PGeom3d

            '   U-Bolt Torus 4

            oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 + DimUBDia.Value / 2 + DimTubeDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimTubeDia.Value / 2, 0)
            ' Torus 4 repeats torus 2's flipped and turned placement for the second set.
            Dim ev3f As New Vector(PI, 0, -PI / 2)
            macrixClamp = GetTransformationMatrix(oVector, ev3f)
            macrixClamp = macrixClampOffset2 * macrixClamp
            macrixClamp = macrixClampStart * macrixClamp

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            PGeom3d = oSymbolGeomHelper.CreateCircularTorus(OccurrenceConnection, (DimTubeDia.Value + DimUBDia.Value) / 2, DimUBDia.Value / 2, (IIf(Round(180, 1) = 180, (3.1433379828417873), (PI))))
            PGeom3d.Transform(macrixClamp)
            SimplePhysical.Outputs("Torus4") = PGeom3d

            '  U-Bolt Leg 5

            If DimBPDia.Value / 2 + DimClampThk.Value * 6 > (0.0) Then

                ' Legs 5 to 8 repeat legs 1 to 4 at the second clamp height, each with the same
                ' guard as its counterpart.
                oVector = New Vector(0, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("UboltLeg5") = PGeom3d

            End If

            '  U-Bolt Leg 6

            If DimBPDia.Value / 2 + DimClampThk.Value * 6 > (0.0) Then

                oVector = New Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                Dim ev3 As New Vector(0, 0, PI)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("UboltLeg6") = PGeom3d

            End If

            '  U-Bolt Leg 7

            If DimTubeDia.Value / 2 + DimClampThk.Value * 6 > (0.0) Then

                ' Leg 7 uses leg 3's local placement and length.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 + DimUBDia.Value / 2 + DimTubeDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimTubeDia.Value / 2, 0)
                Dim ev3 As New Vector(0, 0, PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimTubeDia.Value / 2 + DimClampThk.Value * 6)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("UboltLeg7") = PGeom3d

            End If

            '  U-Bolt Leg 8

            If DimTubeDia.Value / 2 + DimClampThk.Value * 6 > (0.0) Then

                ' Leg 8 uses leg 4's local placement and length.
                oVector = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 - DimTubeDia.Value / 2 - DimUBDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimTubeDia.Value / 2, 0)
                Dim ev3 As New Vector(0, 0, PI / 2)
                macrixClamp = GetTransformationMatrix(oVector, ev3)
                macrixClamp = macrixClampOffset2 * macrixClamp
                macrixClamp = macrixClampStart * macrixClamp

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimTubeDia.Value / 2 + DimClampThk.Value * 6)
                PGeom3d.Transform(macrixClamp)
                SimplePhysical.Outputs("UboltLeg8") = PGeom3d

            End If

            'Top Hat

            oVector = New Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            ' macrixHatStart lifts the top group DimBPLen + DimAPLen above the clamp-start origin
            ' (2.7432 with the defaults) and turns it by DimPoleRot about Z, so the arm, head and
            ' hinges all rotate together with that input.
            Dim ev6 As New Vector(0, 0, DimPoleRot.Value)
            macrixHatStart = GetTransformationMatrix(oVector, ev6)

            ' Comparison binds tighter than And, so this reads as 1 And (DimTopHat <> 0). True
            ' converts to -1 and 1 And -1 is 1, while False gives 0, so the block runs exactly
            ' when DimTopHat is non-zero.
            If 1 And DimTopHat.Value <> 0 Then

                ' ArmLower is placed at X = -0.030607 and extruded 0.061214, twice that amount,
                ' along X, so it spans X = ±0.030607 around the pole axis. Its Z centre is half
                ' its 4/3 × DimTHatDep height, so with the defaults it occupies 0 to 0.060283
                ' above the pole top.
                oVector = New Vector(-0.030607, 0, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2)
                Dim ev3 As New Vector(0, 0, 0)
                macrixHat = GetTransformationMatrix(oVector, ev3)
                macrixHat = macrixHatStart * macrixHat
                ' The composition order is local part, then hat start, then clamp start, so
                ' DimPoleRot turns the block about the pole axis.
                macrixHat = macrixClampStart * macrixHat

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PBasePoints = New Collection(Of Position)
                PBasePoints.Add(New Position(0, -DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                PBasePoints.Add(New Position(0, DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                PBasePoints.Add(New Position(0, DimArmWid.Value / 2, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                PBasePoints.Add(New Position(0, -DimArmWid.Value / 2, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                PBasePoints.Add(New Position(0, -DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))

                ' create linestring
                PLnString = New LineString3d(PBasePoints)
                ' create projection
                PGeom3d = New Projection3d(PLnString, New Vector(1, 0, 0), 0.061214, True)
                PGeom3d.Transform(macrixHat)
                SimplePhysical.Outputs("ArmLower") = PGeom3d

            End If

            ' The arm start sits on top of ArmLower, at height DimTHatDep + DimTHatDep/3, and on
            ' its back edge at X = -0.030607. It is computed even when the top group is off.
            oVector = New Vector(-0.030607, 0, DimTHatDep.Value + DimTHatDep.Value / 3)
            ' Rotating by -DimTHatAngle about Y pivots the arm, head and hinges about the arm
            ' start; with an angle of 0 they stay level.
            Dim ev4b As New Vector(0, -DimTHatAngle.Value, 0)
            macrixArmStart = GetTransformationMatrix(oVector, ev4b)


            ' Both operands are Boolean, so And acts as a logical and of both tests. The length
            ' test fails only when DimHToPole is -0.030607 or less.
            If DimHToPole.Value + 0.030607 > (0.0) And DimTopHat.Value <> 0 Then

                ' Lowering by half of DimTHatDep puts the arm's top face at the arm start, so the
                ' arm hangs from the top of ArmLower. Its length DimHToPole + 0.030607 = 0.278257
                ' with the defaults reaches from the back edge to the head axis.
                oVector = New Vector(0, 0, -DimTHatDep.Value / 2)
                Dim ev3 As New Vector(0, 0, 0)
                macrixHat = GetTransformationMatrix(oVector, ev3)
                ' Every top part stacks its local placement, then the arm start, the hat start and
                ' the clamp start. The tilt therefore pivots at the arm start, not at the pole
                ' base.
                macrixHat = macrixArmStart * macrixHat
                macrixHat = macrixHatStart * macrixHat
                macrixHat = macrixClampStart * macrixHat

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                PBasePoints = New Collection(Of Position)
                PBasePoints.Add(New Position(0, -DimArmWid.Value / 2, -DimTHatDep.Value / 2, False))
                PBasePoints.Add(New Position(0, DimArmWid.Value / 2, -DimTHatDep.Value / 2, False))
                PBasePoints.Add(New Position(0, DimArmWid.Value / 2, DimTHatDep.Value / 2, False))
                PBasePoints.Add(New Position(0, -DimArmWid.Value / 2, DimTHatDep.Value / 2, False))
                PBasePoints.Add(New Position(0, -DimArmWid.Value / 2, -DimTHatDep.Value / 2, False))

                ' create linestring
                PLnString = New LineString3d(PBasePoints)
                ' create projection
                PGeom3d = New Projection3d(PLnString, New Vector(1, 0, 0), DimHToPole.Value + 0.030607, True)
                PGeom3d.Transform(macrixHat)
                SimplePhysical.Outputs("Arm") = PGeom3d

            End If

            'Head

            If DimTHatDep.Value > (0.0) And DimTopHat.Value <> 0 Then
                ' The head axis is placed at the arm's far end. PI/2 about Y sends local X to -Z,
                ' so a solid built along local X hangs downward from the arm start.
                oVector = New Vector(DimHToPole.Value + 0.030607, 0, 0)
                Dim ev4 As New Vector(0, PI / 2, 0)
                macrixHat = GetTransformationMatrix(oVector, ev4)
                macrixHat = macrixArmStart * macrixHat
                macrixHat = macrixHatStart * macrixHat
                macrixHat = macrixClampStart * macrixHat

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                ' The radius is DimHeadDia/2 = 0.129286 with the defaults. The guard drops the
                ' head when DimTHatDep is 0 or less, even if DimTopHat is set.
                PGeom3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, DimTHatDep.Value)
                PGeom3d.Transform(macrixHat)
                SimplePhysical.Outputs("Hat") = PGeom3d

            End If

            '   Hinge 1

            If DimTopHat.Value <> 0 Then

                ' Hinge 1 sits at the head-axis distance along the arm, at Y = 0.99 of the head
                ' radius (0.127993 with the defaults) and 3/4 of DimTHatDep below the arm start.
                ' The PI/2 turn about Z sends its local X onto +Y.
                oVector = New Vector(DimHToPole.Value + 0.030607, DimHeadDia.Value / 2 * 0.99, DimTHatDep.Value / 4 - DimTHatDep.Value)
                Dim ev4c As New Vector(0, 0, PI / 2)
                macrixHat = GetTransformationMatrix(oVector, ev4c)
                macrixHat = macrixArmStart * macrixHat
                macrixHat = macrixHatStart * macrixHat
                macrixHat = macrixClampStart * macrixHat

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                ' The outer profile is a 0.0254 by 0.00635 rectangle starting at Y =
                ' -DimTHatDep/4. Its height is (DimTHatWid - DimHeadDia)/2 plus 1% of the head
                ' radius: 0.018288 + 0.001293 = 0.019581 with the defaults.
                Points = New Collection(Of Position)
                Points.Add(New Position(0.0127, -(DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
                Points.Add(New Position(-0.0127, -(DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
                Points.Add(New Position(-0.0127, 0.00635 - (DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
                Points.Add(New Position(0.0127, 0.00635 - (DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
                Points.Add(New Position(0.0127, -(DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))

                ' The inner profile at height 0 is 0.0254 by DimTHatDep/2 and centred, so the
                ' ruled solid tapers from this full rectangle to the thinner outer one.
                Dim points1 As New Collection(Of Position)
                points1.Add(New Position(0.0127, -(DimTHatDep.Value / 2) / 2, 0))
                points1.Add(New Position(-0.0127, -(DimTHatDep.Value / 2) / 2, 0))
                points1.Add(New Position(-0.0127, (DimTHatDep.Value / 2) / 2, 0))
                points1.Add(New Position(0.0127, (DimTHatDep.Value / 2) / 2, 0))
                points1.Add(New Position(0.0127, -(DimTHatDep.Value / 2) / 2, 0))

                PGeom3d = New Ruled3d(New LineString3d(Points), New LineString3d(points1), True)

                ' Read with the same element layout as GetTransformationMatrix, the extra matrix
                ' maps local X to Y, Y to Z and Z to X. It sits on the right of macrixHat, like
                ' the local placement factor in every other chain.
                PGeom3d.Transform(macrixHat * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
                SimplePhysical.Outputs("HingeUpper1") = PGeom3d

            End If

            '   Hinge 2

            If DimTopHat.Value <> 0 Then

                ' Hinge 2 mirrors hinge 1: a negative Y offset and -PI/2 about Z send its local X
                ' onto -Y, and its two profiles are identical to hinge 1's.
                oVector = New Vector(DimHToPole.Value + 0.030607, -DimHeadDia.Value / 2 * 0.99, DimTHatDep.Value / 4 - DimTHatDep.Value)
                Dim ev4d As New Vector(0, 0, -PI / 2)
                macrixHat = GetTransformationMatrix(oVector, ev4d)
                macrixHat = macrixArmStart * macrixHat
                macrixHat = macrixHatStart * macrixHat
                macrixHat = macrixClampStart * macrixHat

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                Points = New Collection(Of Position)
                Points.Add(New Position(0.0127, -(DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
                Points.Add(New Position(-0.0127, -(DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
                Points.Add(New Position(-0.0127, 0.00635 - (DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
                Points.Add(New Position(0.0127, 0.00635 - (DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))
                Points.Add(New Position(0.0127, -(DimTHatDep.Value / 2) / 2 + 0, (DimTHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2 * 0.01)))

                Dim points1 As New Collection(Of Position)
                points1.Add(New Position(0.0127, -(DimTHatDep.Value / 2) / 2, 0))
                points1.Add(New Position(-0.0127, -(DimTHatDep.Value / 2) / 2, 0))
                points1.Add(New Position(-0.0127, (DimTHatDep.Value / 2) / 2, 0))
                points1.Add(New Position(0.0127, (DimTHatDep.Value / 2) / 2, 0))
                points1.Add(New Position(0.0127, -(DimTHatDep.Value / 2) / 2, 0))

                PGeom3d = New Ruled3d(New LineString3d(Points), New LineString3d(points1), True)

                PGeom3d.Transform(macrixHat * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
                SimplePhysical.Outputs("HingeUpper2") = PGeom3d

            End If

        Catch ex As Exception
            ' Throw with no argument rethrows the caught exception with its original stack trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles the non-graphic outputs. It must assign _equipment first, because both cable-port
    ''' methods read it, and then processes the datum point, the cable port and finally weight and
    ''' CG.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' Each output goes through the same three cases. An output the user deleted is not
        ' touched. A missing output is created. An existing output is re-evaluated only while the
        ' user has not taken control of it, and CanDeleteIndependently then mirrors that
        ' user-control state.
        Try
            '==============================
            ' Setting the parent equipment
            '==============================
            _equipment = DirectCast(Occurrence, Equipment)

            'Evaluate outputs.
            If Not DatumPoint1.HasBeenDeletedByUser Then

                ' check to see if the output exists
                If DatumPoint1.Output Is Nothing Then

                    ' ****************************************************************
                    ' Scenario 1: 1st time execution (output value is Nothing)
                    ' Create the output and assign it to the output collection
                    ' ****************************************************************
                    DatumPoint1.Output = CreateDatumPoint1()

                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then

                    ' ****************************************************************
                    ' Scenario 2: Subsequent executions where the output was created
                    '             by this definition and the user has not modified it.
                    ' Edit the output that is already created
                    ' ****************************************************************
                    EvaluateDatumPoint1(DatumPoint1.Output)

                End If

                'Specify whether the assembly output has been overridden or not by the user
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)

            End If

            'Evaluate outputs.
            If Not CablePort1.HasBeenDeletedByUser Then

                ' check to see if the output exists
                If CablePort1.Output Is Nothing Then

                    ' ****************************************************************
                    ' Scenario 1: 1st time execution (output value is Nothing)
                    ' Create the output and assign it to the output collection
                    ' ****************************************************************
                    CablePort1.Output = CreateCablePort1()

                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then

                    ' ****************************************************************
                    ' Scenario 2: Subsequent executions where the output was created
                    '             by this definition and the user has not modified it.
                    ' Edit the output that is already created
                    ' ****************************************************************
                    EvaluateCablePort1(CablePort1.Output)

                End If

                'Specify whether the assembly output has been overridden or not by the user
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)

            End If

            ' Weight and centre of gravity are evaluated through this class's ICustomWeightCG
            ' implementation, after both outputs are settled.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates port number 1 from the equipment's part number, hosted by _equipment, and then
    ''' positions it with EvaluateCablePort1, so a new port is placed exactly as a re-evaluated one
    ''' would be.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        'Create an occurrence based on the port interface
        Dim oCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        oCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim bo As BusinessObject = oCablePort

        EvaluateCablePort1(bo)

        'Return the cable port
        Return bo
    End Function

    ''' <summary>
    ''' Repositions the port on every evaluation. A local offset is built from the clamp dimensions
    ''' and combined with the equipment matrix, and the result's origin and X axis become the port
    ''' location and normal.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        '==================================================
        'Set the Cableport location and orientation
        '==================================================
        Dim oCablePort As CablePort = DirectCast(businessObject, CablePort)

        'Set placement type
        oCablePort.PortConstraint.PortPlacementType = PortPlacementType.PlaceByHostAndReference

        Dim PMat As Matrix4X4
        '-----------------------------------------------------------------------
        ' INITIALIZE VARIABLES
        '-----------------------------------------------------------------------

        Dim oVector As New Vector(-DimClampL.Value + DimBPDia.Value * 0.5 + DimUBDia.Value * 2 - DimTubeDia.Value * 0.5, -(-DimBPDia.Value / 2 - DimClampThk.Value - DimClampW.Value / 2 + DimUBDia.Value / 2 + DimTubeDia.Value / 2) + DimTubeDia.Value * 0.5 + DimUBDia.Value * 0.5, -DimClOff1.Value)
        ' The offset reuses the clamp-start X and Z, -0.15113 and -0.508 with the defaults. Its Y
        ' is the negated leg 3 X plus DimTubeDia/2 + DimUBDia/2: 0.05715 + 0.01905 + 0.00508 =
        ' 0.08128. The PI/2 turn about Y sends local X to -Z, so the normal points down along the
        ' equipment's Z.
        Dim ev5 As New Vector(0, PI / 2, 0)
        ' CType is needed because GetTransformationMatrix returns Object. The equipment matrix is
        ' the left factor, so the local offset follows the equipment's position and orientation.
        PMat = _equipment.Matrix * CType(GetTransformationMatrix(oVector, ev5), Matrix4X4)

        'Set Cableport location
        oCablePort.Location = PMat.Origin

        'Set Cableport orientation
        oCablePort.NormalVector = PMat.XAxis
    End Sub

    ''' <summary>
    ''' Creates a datum shape named DatumPoint1 in the Route aspect with Z as its axis direction,
    ''' then places it through EvaluateDatumPoint1, so creation and later updates share one
    ''' placement rule.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim location As Position = New Position(0, 0, 0)
        Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Route, AxisDirection.Z, location, False)
        Dim bo As BusinessObject = datumShape

        'Use the method defined below to evaluate the datum location
        EvaluateDatumPoint1(bo)

        'Return the assembly output
        Return bo
    End Function

    ''' <summary>
    ''' Keeps the datum at the equipment's own origin; because the position is set relative to the
    ''' parent, the datum follows the equipment when it moves.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumShape As GenericShape = DirectCast(businessObject, GenericShape)

        ' Root Coordinate System
        Dim location As New Position(0.0, 0.0, 0.0)

        'Set the transform.
        SetChildPositonRelativeToParent(datumShape, location)
    End Sub


    ''' <summary>
    ''' Calculates the arc tangent of specified value.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ' Math.Atan returns radians between -PI/2 and PI/2; for d = 1 the result is PI/4, about
        ' 0.7854.
        Return Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG( _
                   ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) _
                   Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub

End Class
