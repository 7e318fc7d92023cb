' Builds a parametric equipment symbol. ConstructOutputs turns the nine dimension inputs into
' solids in the Physical aspect. EvaluateAssembly creates or refreshes one datum point and three
' cable ports as separate assembly outputs. Every placement goes through GetTransformationMatrix,
' which turns a translation plus X, Y and Z rotation angles into a Matrix4X4; the solids are also
' composed with a shared vertical offset. EvaluateAssembly must store the occurrence in _equipment
' before any port is created or evaluated, because the port methods read its part number and
' placement matrix.
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
''' <summary>
''' VariableOutputs lets the set of graphic outputs change between evaluations. That matters because
''' the three LED shapes below are only produced when their DimHeight-based depth is positive.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class MLLA_PMS
    Inherits EquipmentAssemblyDefinition

    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG
    ''' <summary>
    ''' Holds a snapshot of a PipePortDef's values in plain fields. The constructor renames Id to ID
    ''' and splits NPD into its size and its units.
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
        ''' Each property is read once here, and the object keeps no reference to pipePortDef
        ''' afterwards.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            MyBase.New

            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth receive real values only when TerminationClass is
            ' 5 and are zeroed for every other class. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are copied unconditionally, so only the narrower fields
            ' depend on the class.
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
            ' NPD keeps only the bare Size. The unit string goes to NPDUnitType, and both are
            ' needed to read the number correctly.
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
    ''' Holds the occurrence cast to Equipment at the start of EvaluateAssembly. The cable port
    ''' methods read its Part.PartNumber and Matrix, so they must not run before that assignment.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Input index 1 is the catalog part and the dimensions follow at indices 2 to 9. The fourth
    ''' InputDouble argument is the value used when none is supplied.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimBMGap1", "Body Mount Gap 1", 0.0508)> Public DimBMGap1 As InputDouble
    <InputDouble(3, "DimBMGap2", "Body Mount Gap 2", 0.52705)> Public DimBMGap2 As InputDouble
    ''' <summary>
    ''' DimCPHeight and DimHeight together give the shared vertical offset -(DimHeight -
    ''' DimCPHeight). With the defaults that is -(0.112268 - 0.08382) = -0.028448.
    ''' </summary>
    <InputDouble(4, "DimCPHeight", "Conduit Port Height", 0.08382)> Public DimCPHeight As InputDouble
    <InputDouble(5, "DimHeight", "Height", 0.112268)> Public DimHeight As InputDouble
    <InputDouble(6, "DimLEDLength", "LED Length", 0.6096)> Public DimLEDLength As InputDouble
    <InputDouble(7, "DimLEDWidth", "LED Width", 0.150622)> Public DimLEDWidth As InputDouble
    <InputDouble(8, "DimLength", "Length", 0.658876)> Public DimLength As InputDouble
    <InputDouble(9, "DimWidth", "Width", 0.17526)> Public DimWidth As InputDouble


    ''' <summary>
    ''' Output index 1 is the datum shape and indices 2 to 4 are the cable ports. The ports are
    ''' numbered 1 to 3 here and in the CablePort constructors alike.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Defined)> Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Owned)> Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Owned)> Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Owned)> Public CablePort3 As AssemblyOutput
    'Physical Aspect
    <Aspect("Physical", "Physical Aspect", AspectID.Physical)> Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Converts Euler angles in radians into a rotation quaternion built from their half-angle
    ''' sines and cosines. It then writes the rotation into elements 0-10 and the translation into
    ''' 12-14. Elements 0-2, 4-6 and 8-10 are the images of the X, Y and Z axes, and elements 3, 7,
    ''' 11 and 15 are 0, 0, 0 and 1. No return type is declared, so callers convert the result with
    ''' CType.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim c1 As Double = Math.Sin(eulerAngles.Y / 2.0)
        Dim c2 As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim c3 As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim c4 As Double = Math.Cos(eulerAngles.Z / 2.0)
        Dim c5 As Double = Math.Sin(eulerAngles.X / 2.0)
        Dim c6 As Double = Math.Cos(eulerAngles.X / 2.0)
        ' w and z are partial products reused by the four quaternion components x, y, zz and ww.
        Dim w As Double = c2 * c4
        Dim z As Double = c1 * c3
        Dim x As Double = c5 * w - c6 * z
        Dim y As Double = c6 * c1 * c4 + c5 * c2 * c3
        Dim zz As Double = c6 * c2 * c3 - c5 * c1 * c4
        Dim ww As Double = c6 * w + c5 * z
        Dim transformMatrix As Matrix4X4 = New Matrix4X4()

        ' Example with angles (0, PI/2, 0): c1 = c2 = 0.7071, c3 = 0, c4 = 1, c5 = 0 and c6 = 1,
        ' giving x = 0, y = 0.7071, zz = 0 and ww = 0.7071. Element 0 becomes 0.5 - 0.5 = 0,
        ' element 2 becomes -1 and element 8 becomes 1. Local X therefore turns into -Z and local
        ' Z into +X.
        transformMatrix.SetIndexValue(0, ww * ww + x * x - y * y - zz * zz)
        transformMatrix.SetIndexValue(1, 2 * x * y + 2 * ww * zz)
        transformMatrix.SetIndexValue(2, 2 * x * zz - 2 * ww * y)
        transformMatrix.SetIndexValue(3, 0)
        ' Example with angles (0, 0, PI): zz = 1 and x = y = ww = 0. Elements 0 and 5 become -1
        ' and element 10 becomes 1, a half turn about Z that reverses X and Y.
        transformMatrix.SetIndexValue(4, 2 * x * y - 2 * ww * zz)
        transformMatrix.SetIndexValue(5, ww * ww - x * x + y * y - zz * zz)
        transformMatrix.SetIndexValue(6, 2 * y * zz + 2 * ww * x)
        transformMatrix.SetIndexValue(7, 0)
        transformMatrix.SetIndexValue(8, 2 * x * zz + 2 * ww * y)
        transformMatrix.SetIndexValue(9, 2 * y * zz - 2 * ww * x)
        transformMatrix.SetIndexValue(10, ww * ww - x * x - y * y + zz * zz)
        transformMatrix.SetIndexValue(11, 0)
        ' Elements 12-14 carry the translation unchanged by the rotation.
        transformMatrix.SetIndexValue(12, translation.X)
        transformMatrix.SetIndexValue(13, translation.Y)
        transformMatrix.SetIndexValue(14, translation.Z)
        transformMatrix.SetIndexValue(15, 1)
        Return transformMatrix
    End Function

    ''' <summary>
    ''' Builds each solid the same way. It makes a local placement matrix, composes it with
    ''' offsetMatrix, creates the shape in local coordinates, moves it with Transform, and stores it
    ''' under a fixed output name in SimplePhysical.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try

            Dim symbolGeometryHelper As SymbolGeometryHelper = New SymbolGeometryHelper()
            Dim transformMatrix As Matrix4X4 = New Matrix4X4()
            Dim offsetMatrix As Matrix4X4 = New Matrix4X4()
            Dim outputfeature As Geometry3d

            '3D Body
            Dim translation As Vector = New Vector(0, 0, -(Me.DimHeight.Value - Me.DimCPHeight.Value))
            Dim eulerAngles As Vector = New Vector(0, 0, 0)
            ' offsetMatrix is a pure translation by -(DimHeight - DimCPHeight) along Z, the same Z
            ' used for cable ports 1 and 2. It is composed into the solids below so the body
            ' shares their vertical reference.
            offsetMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            'LED Body1
            If Me.DimHeight.Value * 0.4 > 0 Then
                ' The guard Height*0.4 > 0 holds only for a positive DimHeight, so a zero or
                ' negative height drops LEDBody1. The same test gates LEDBody2 and LEDCover1, but
                ' not LEDCover2 or the two ports.
                translation = New Vector(0, 0, -Me.DimCPHeight.Value + Me.DimHeight.Value)
                ' A +PI/2 turn about Y maps the extrusion direction +X onto -Z, so this slab grows
                ' downward from DimHeight to 0.6·DimHeight on the local Z scale.
                eulerAngles = New Vector(0, PI / 2.0, 0)
                transformMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMatrix = offsetMatrix * transformMatrix
                ' Resets the helper to a newly constructed Matrix4X4 before each shape. Placement
                ' is applied afterwards by Transform, not through the helper.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim ledbody1ControlPointList As Collection(Of Position) = New Collection(Of Position)()

                ' The profile is a rectangle in the local YZ plane, 1.6·DimBMGap1 along Y and
                ' 1.1·DimBMGap2 along Z; the defaults give half-sizes 0.04064 and 0.2898775. The
                ' fifth point repeats the first to close the profile.
                ledbody1ControlPointList.Add(New Position(0, -((Me.DimBMGap1.Value * 1.6) / 2.0), -((Me.DimBMGap2.Value * 1.1) / 2.0), False))
                ledbody1ControlPointList.Add(New Position(0, (Me.DimBMGap1.Value * 1.6) / 2.0, -((Me.DimBMGap2.Value * 1.1) / 2.0), False))
                ledbody1ControlPointList.Add(New Position(0, (Me.DimBMGap1.Value * 1.6) / 2.0, (Me.DimBMGap2.Value * 1.1) / 2.0, False))
                ledbody1ControlPointList.Add(New Position(0, -((Me.DimBMGap1.Value * 1.6) / 2.0), (Me.DimBMGap2.Value * 1.1) / 2.0, False))
                ledbody1ControlPointList.Add(New Position(0, -((Me.DimBMGap1.Value * 1.6) / 2.0), -((Me.DimBMGap2.Value * 1.1) / 2.0), False))

                ' Extrudes along local +X by 0.4·DimHeight, which is 0.0449072 with the default
                ' height.
                outputfeature = New Projection3d(New LineString3d(ledbody1ControlPointList), New Vector(1, 0, 0), Me.DimHeight.Value * 0.4, True)
                outputfeature.Transform(transformMatrix)
                Me.SimplePhysical.Outputs("LEDBody1") = outputfeature
            End If

            'LED Body2
            If Me.DimHeight.Value * 0.3 > 0 Then

                ' Starts at 0.6·DimHeight and extrudes 0.3·DimHeight downward. It therefore fills
                ' 0.6 down to 0.3 of the height, directly below LEDBody1.
                translation = New Vector(0, 0, -Me.DimCPHeight.Value + Me.DimHeight.Value * 0.6)
                eulerAngles = New Vector(0, PI / 2, 0)
                transformMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMatrix = offsetMatrix * transformMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim ledbody2ControlPointList As Collection(Of Position) = New Collection(Of Position)()

                ' Width comes from DimWidth (half 0.08763 by default). Length is 1.13·DimBMGap2,
                ' slightly longer than the 1.1 factor used for LEDBody1.
                ledbody2ControlPointList.Add(New Position(0, -(Me.DimWidth.Value / 2.0), -((Me.DimBMGap2.Value * 1.13) / 2.0), False))
                ledbody2ControlPointList.Add(New Position(0, Me.DimWidth.Value / 2.0, -((Me.DimBMGap2.Value * 1.13) / 2.0), False))
                ledbody2ControlPointList.Add(New Position(0, Me.DimWidth.Value / 2.0, (Me.DimBMGap2.Value * 1.13) / 2.0, False))
                ledbody2ControlPointList.Add(New Position(0, -(Me.DimWidth.Value / 2.0), (Me.DimBMGap2.Value * 1.13) / 2.0, False))
                ledbody2ControlPointList.Add(New Position(0, -(Me.DimWidth.Value / 2.0), -((Me.DimBMGap2.Value * 1.13) / 2.0), False))
                outputfeature = New Projection3d(New LineString3d(ledbody2ControlPointList), New Vector(1, 0, 0), Me.DimHeight.Value * 0.3, True)
                outputfeature.Transform(transformMatrix)
                Me.SimplePhysical.Outputs("LEDBody2") = outputfeature
            End If

            'LED Cover1
            If Me.DimHeight.Value * 0.1 > 0 Then

                ' Placed at 0.2·DimHeight and turned -PI/2 about Y, which maps +X onto +Z. Its
                ' 0.1·DimHeight extrusion fills 0.2 to 0.3 and meets the bottom of LEDBody2.
                translation = New Vector(0, 0, -Me.DimCPHeight.Value + Me.DimHeight.Value * 0.2)
                eulerAngles = New Vector(0, -PI / 2, 0)
                transformMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMatrix = offsetMatrix * transformMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim ledcover1ControlPointList As Collection(Of Position) = New Collection(Of Position)()

                ' The footprint is DimLEDWidth by DimLEDLength, 0.150622 by 0.6096 with the
                ' defaults.
                ledcover1ControlPointList.Add(New Position(0, -(Me.DimLEDWidth.Value / 2.0), -(Me.DimLEDLength.Value / 2.0), False))
                ledcover1ControlPointList.Add(New Position(0, Me.DimLEDWidth.Value / 2.0, -(Me.DimLEDLength.Value / 2.0), False))
                ledcover1ControlPointList.Add(New Position(0, Me.DimLEDWidth.Value / 2.0, (Me.DimLEDLength.Value / 2.0), False))
                ledcover1ControlPointList.Add(New Position(0, -(Me.DimLEDWidth.Value / 2.0), (Me.DimLEDLength.Value / 2.0), False))
                ledcover1ControlPointList.Add(New Position(0, -(Me.DimLEDWidth.Value / 2.0), -(Me.DimLEDLength.Value / 2.0), False))
                outputfeature = New Projection3d(New LineString3d(ledcover1ControlPointList), New Vector(1, 0, 0), Me.DimHeight.Value * 0.1, True)
                outputfeature.Transform(transformMatrix)
                Me.SimplePhysical.Outputs("LEDCover1") = outputfeature
            End If

            'LED Cover2
            Dim LEDCover2Layer As Boolean = True

            ' Shifted -0.1·DimHeight along Y and set at 0.2·DimHeight, the same level as the base
            ' of LEDCover1.
            translation = New Vector(0, -Me.DimHeight.Value * 0.1, -Me.DimCPHeight.Value + Me.DimHeight.Value * 0.2)
            eulerAngles = New Vector(0, PI / 2.0, 0)
            transformMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            transformMatrix = offsetMatrix * transformMatrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

            Dim LEDCover2ControlPointList As Collection(Of Position) = New Collection(Of Position)()

            ' The profile spans ±0.1·DimHeight in Y and ±0.4·DimLEDLength in Z. These Positions
            ' use the three-argument constructor, unlike the other profiles.
            LEDCover2ControlPointList.Add(New Position(0, -(Me.DimHeight.Value * 0.2) / 2.0, -(Me.DimLEDLength.Value * 0.8) / 2.0))
            LEDCover2ControlPointList.Add(New Position(0, -(Me.DimHeight.Value * 0.2) / 2.0, Me.DimLEDLength.Value * 0.8 / 2.0))
            LEDCover2ControlPointList.Add(New Position(0, Me.DimHeight.Value * 0.2 / 2.0, Me.DimLEDLength.Value * 0.8 / 2.0))
            LEDCover2ControlPointList.Add(New Position(0, Me.DimHeight.Value * 0.2 / 2.0, -(Me.DimLEDLength.Value * 0.8) / 2.0))
            LEDCover2ControlPointList.Add(New Position(0, -(Me.DimHeight.Value * 0.2) / 2.0, -(Me.DimLEDLength.Value * 0.8) / 2.0))

            ' Revolves half a turn (PI) about a Z-parallel axis through (0, 0.1·DimHeight, 0),
            ' which lies on the profile's +Y edge. This sweeps a half-cylinder of radius
            ' 0.2·DimHeight and length 0.8·DimLEDLength; the defaults give radius 0.0224536 and
            ' length 0.48768.
            outputfeature = New Revolution3d(New LineString3d(LEDCover2ControlPointList), New Vector(0, 0, 1), New Position(0, Me.DimHeight.Value * 0.1, 0), Math.PI, True)
            outputfeature.Transform(transformMatrix)
            Me.SimplePhysical.Outputs("LEDCover2") = outputfeature

            '3D Port
            Dim Port1Layer As Boolean = True

            ' Port1 sits at +DimLength/2 with a half turn about Z, reversing its local X. Port2
            ' uses the same cone unrotated at -DimLength/2, so the pair are mirror images.
            translation = New Vector(Me.DimLength.Value / 2.0, 0, 0)
            eulerAngles = New Vector(0, 0, PI)
            transformMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            transformMatrix = offsetMatrix * transformMatrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            ' Both radii scale with DimBMGap1 (0.0127 and 0.01524 by default). The length
            ' (DimLength - 1.1·DimBMGap2)/2 spans from LEDBody1's end at 1.1·DimBMGap2/2 out to
            ' DimLength/2; the defaults give (0.658876 - 0.579755)/2 = 0.0395605. This length is
            ' positive only while DimLength exceeds 1.1·DimBMGap2.
            outputfeature = symbolGeometryHelper.CreateEccentricCone(Me.OccurrenceConnection, (Me.DimBMGap1.Value * 0.5) / 2, (Me.DimBMGap1.Value * 0.6) / 2, (Me.DimLength.Value - Me.DimBMGap2.Value * 1.1) / 2, 0) '3D Port
            outputfeature.Transform(transformMatrix)
            Me.SimplePhysical.Outputs("Port1") = outputfeature

            Dim Port2Layer As Boolean = True

            translation = New Vector(-Me.DimLength.Value / 2.0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            transformMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            transformMatrix = offsetMatrix * transformMatrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            outputfeature = symbolGeometryHelper.CreateEccentricCone(Me.OccurrenceConnection, (Me.DimBMGap1.Value * 0.5) / 2, (Me.DimBMGap1.Value * 0.6) / 2, (Me.DimLength.Value - Me.DimBMGap2.Value * 1.1) / 2, 0) '3D Port
            outputfeature.Transform(transformMatrix)
            Me.SimplePhysical.Outputs("Port2") = outputfeature

            translation = New Vector(0, 0, -(Me.DimHeight.Value - Me.DimCPHeight.Value))
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, -(Me.DimHeight.Value - Me.DimCPHeight.Value))
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, -(Me.DimHeight.Value - Me.DimCPHeight.Value))
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, -(Me.DimHeight.Value - Me.DimCPHeight.Value))
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, -(Me.DimHeight.Value - Me.DimCPHeight.Value))
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, -(Me.DimHeight.Value - Me.DimCPHeight.Value))
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        Catch ex As Exception
            ' Throw with no operand rethrows the caught exception unchanged, so the caller sees
            ' the original error and stack trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same create-or-refresh cycle for the datum point and for each cable port in output
    ''' order, then evaluates weight and CG.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try

            ' Must come first, because the port Create and Evaluate methods read _equipment's part
            ' number and matrix.
            _equipment = CType(Me.Occurrence, Equipment)

            ' An output the user deleted is left alone and never recreated. Otherwise it is
            ' created when absent, or re-evaluated to follow the current dimensions unless the
            ' user controls its behavior. In that case its edited state is kept, and only then may
            ' it be deleted independently.
            If (Not Me.DatumPoint1.HasBeenDeletedByUser) Then

                If Me.DatumPoint1.Output Is Nothing Then
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                        EvaluateDatumPoint1(Me.DatumPoint1.Output)
                    End If
                End If

                ' Make the outputs editable in the UI for user defined deletion
                Me.DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output)

            End If


            ' Same cycle as DatumPoint1, for cable port 1.
            If (Not Me.CablePort1.HasBeenDeletedByUser) Then

                If Me.CablePort1.Output Is Nothing Then
                    Me.CablePort1.Output = CreateCablePort1()
                Else
                    If Not Me.IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                        EvaluateCablePort1(Me.CablePort1.Output)
                    End If
                End If

                ' Make the outputs editable in the UI for user defined deletion
                Me.CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort1.Output)

            End If

            ' Same cycle, for cable port 2.
            If (Not Me.CablePort2.HasBeenDeletedByUser) Then

                If Me.CablePort2.Output Is Nothing Then
                    Me.CablePort2.Output = CreateCablePort2()
                Else
                    If Not Me.IsBehaviorControlledByUser(Me.CablePort2.Output) Then
                        EvaluateCablePort2(Me.CablePort2.Output)
                    End If
                End If

                ' Make the outputs editable in the UI for user defined deletion
                Me.CablePort2.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort2.Output)

            End If

            ' Same cycle, for cable port 3.
            If (Not Me.CablePort3.HasBeenDeletedByUser) Then

                If Me.CablePort3.Output Is Nothing Then
                    Me.CablePort3.Output = CreateCablePort3()
                Else
                    If Not Me.IsBehaviorControlledByUser(Me.CablePort3.Output) Then
                        EvaluateCablePort3(Me.CablePort3.Output)
                    End If
                End If

                ' Make the outputs editable in the UI for user defined deletion
                Me.CablePort3.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort3.Output)

            End If

            ' Runs last, after every output has been created or refreshed.
            Me.EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Creates cable port number 1 on _equipment using the part number. It then places the port
    ''' through EvaluateCablePort1, so a new port starts where a later refresh would put it.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber,
                                                           1, _equipment, False)

        cablePort.PortConstraint.ReferenceGeometry = Me.CablePort1.Output

        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Placed at (+DimLength/2, 0, -(DimHeight - DimCPHeight)) with no rotation, so the normal is
    ''' the equipment's local +X; with the defaults the local point is (0.329438, 0, -0.028448).
    ''' Combining with _equipment.Matrix makes the port follow the equipment's placement.
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.NormalTo
        Dim translation As Vector = New Vector(Me.DimLength.Value / 2.0, 0, -(Me.DimHeight.Value - Me.DimCPHeight.Value))
        Dim eulerAngles As Vector = New Vector(0, 0, 0)
        Dim portMatrix As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        ' Only the combined matrix's origin and X axis are used, as the port location and normal.
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Creates cable port number 2 the same way as port 1, then places it through
    ''' EvaluateCablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber,
                                                           2, _equipment, False)

        cablePort.PortConstraint.ReferenceGeometry = Me.CablePort2.Output

        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Mirrors port 1 at -DimLength/2. The half turn about Z makes elements 0 and 5 equal -1, so
    ''' the normal points along local -X.
    ''' </summary>
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.NormalTo
        Dim translation As Vector = New Vector(-Me.DimLength.Value / 2.0, 0, -(Me.DimHeight.Value - Me.DimCPHeight.Value))
        Dim eulerAngles As Vector = New Vector(0, 0, PI)
        Dim portMatrix As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis

    End Sub
    ''' <summary>
    ''' Creates cable port number 3 and places it through EvaluateCablePort3.
    ''' </summary>
    Private Function CreateCablePort3() As BusinessObject
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)

        cablePort.PortConstraint.ReferenceGeometry = Me.CablePort3.Output
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort3(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Port 3 sits at the equipment origin. The -PI/2 turn about Y maps X onto +Z, so its normal
    ''' points along local +Z.
    ''' </summary>
    Private Sub EvaluateCablePort3(businessObject As BusinessObject)

        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.NormalTo
        Dim translation As Vector = New Vector(0, 0, 0)
        Dim eulerAngles As Vector = New Vector(0, -PI / 2, 0)


        Dim portMatrix As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis

    End Sub
    'Create Datum Point 1
    Private Function CreateDatumPoint1() As BusinessObject
        ' Creates the datum shape named DatumPoint1 in the DesignedPhysical aspect at the origin
        ' with an undefined axis direction, then places it through EvaluateDatumPoint1.
        Dim shapePosition As Position = New Position(0, 0, 0)
        Dim genericShape As GenericShape = Me.CreateDatumShape("DatumPoint1", AspectID.DesignedPhysical,
                                                                   Ingr.SP3D.Equipment.Middle.Services.AxisDirection.Undefined, shapePosition, False)

        Dim businessObject As BusinessObject = genericShape
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    'Evaluate Datum Point 1 Physical Aspect
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
        Dim genericShape As GenericShape = CType(businessObject, GenericShape)
        Dim relativePosition As Position = New Position(0, 0, 0)
        ' Pins the datum back to (0, 0, 0) relative to the parent. Any move is undone on the next
        ' evaluation unless the user controls the datum's behavior.
        Me.SetChildPositonRelativeToParent(genericShape, relativePosition)

    End Sub

    'Helper Arctangent()
    Private Function ArcTan(d As Double) As Double
        ' Returns Math.Atan(d), an angle in radians between -PI/2 and PI/2.
        ArcTan = Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG and is called at the end of EvaluateAssembly with the occurrence.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub
End Class
