' Builds an equipment symbol's simple physical geometry from nine dimension inputs, A to I, and
' keeps a datum point at the equipment origin. ConstructOutputs draws each part as a closed
' rectangle in a YZ plane, extrudes it along X, and moves it into place with a matrix from
' GetTransformationMatrix. Every call passes zero rotation, so those matrices only translate. The
' parts are mirrored plates above and below Box1's centre plane, a B by A block of depth C, and a
' frame of strips on the block's face at X = C. EvaluateAssembly casts the occurrence to
' Equipment, creates or repositions DatumPoint1 unless the user has deleted it or taken control of
' it, and then calls EvaluateWeightCG.
Option Strict Off
Imports System.Math
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Box1 and Cylinder1 are written only when C is positive, so the set of SimplePhysical outputs
''' changes with the inputs.
''' </summary>
<VariableOutputs()> _
<CacheOption(CacheOptionType.Cached)> _
<SymbolVersion("1.0.0.0")> _
Public Class SSP
    Inherits EquipmentAssemblyDefinition

    Implements ICustomWeightCG

    ''' <summary>
    ''' Set at the start of each EvaluateAssembly from the occurrence being evaluated; the CType
    ''' cast there throws if the occurrence is not an Equipment.
    ''' </summary>
    Private _equipment As Equipment

    '**************************************************************************
    'PipingPort data
    '**************************************************************************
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
        ''' Copies the port definition's values field by field. Only three values are not copied
        ''' straight across: FlangeProjection and SeatingDepth depend on TerminationClass, and NPD
        ''' is split into its size and its unit text.
        ''' </summary>
        Public Sub New(ByVal portDefinition As PipePortDef)
            EndPractice = portDefinition.EndPractice
            EndPreparation = portDefinition.EndPreparation
            EndStandard = portDefinition.EndStandard
            FlangeOrHubOutsideDiameter = portDefinition.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = portDefinition.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = portDefinition.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = portDefinition.FlangeProjectionOrSocketOffset

            'Reversing flange projection and simplification offset for socket-welded end due to inconsistency in the SDK API
            If portDefinition.TerminationClass = 5 Then
                ' For TerminationClass 5, FlangeProjection takes the same value as
                ' FlangeProjectionOrSocketOffset, and SeatingDepth takes the same value as
                ' SeatingOrGrooveOrSocketDepth.
                FlangeProjection = portDefinition.FlangeProjectionOrSocketOffset
                SeatingDepth = portDefinition.SeatingOrGrooveOrSocketDepth
            Else
                ' Any other class leaves both at 0, while the combined fields above and below keep
                ' the definition's values for every class.
                FlangeProjection = 0
                SeatingDepth = 0
            End If

            FlowDirection = portDefinition.FlowDirection
            ID = portDefinition.Id
            LinerThicknessAtFaceOfFlange = portDefinition.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = portDefinition.LinerThicknessAtInsideDiameter
            ' NPD is held as a bare number, with its unit kept separately in NPDUnitType, so the
            ' two must be read together.
            NPD = portDefinition.NPD.Size
            NPDUnitType = portDefinition.NPD.Units
            PipingInsideDiameter = portDefinition.PipingInsideDiameter
            PipingOutsideDiameter = portDefinition.PipingOutsideDiameter
            PipingPointBasis = portDefinition.PipingPointBasis
            PortIndex = portDefinition.PortIndex
            PressureRating = portDefinition.PressureRating
            RaisedFaceOrSocketDiameter = portDefinition.RaisedFaceOrSocketDiameter
            RatingPractice = portDefinition.RatingPractice
            ReinforcedWallThickness = portDefinition.ReinforcedWallThickness
            SchedulePractice = portDefinition.SchedulePractice
            ScheduleThickness = portDefinition.ScheduleThickness
            SeatingOrGrooveOrSocketDepth = portDefinition.SeatingOrGrooveOrSocketDepth
            TerminationClass = portDefinition.TerminationClass
            TerminationSubClass = portDefinition.TerminationSubClass
            WallThicknessOrGrooveSetback = portDefinition.WallThicknessOrGrooveSetback
        End Sub
    End Class

    '**************************************************************************
    'All inputs have to be defined at class level
    '**************************************************************************
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' A is the Z height of Box1, Box2 and Box5. It also fixes the plate heights D − A and A − F
    ''' and the strip heights (A − H)/2. Default 0.762.
    ''' </summary>
    <InputDouble(2, "A", "", 0.762)> _
    Public A As InputDouble

    ''' <summary>
    ''' B is the Y width of Box1, Box3 and Box4, and the base of the plate widths B − E and G − B.
    ''' Default 0.6096.
    ''' </summary>
    <InputDouble(3, "B", "", 0.6096)> _
    Public B As InputDouble

    ''' <summary>
    ''' C is Box1's X depth and the X position of the face strips, of Box6 (at 1.1 × C) and of
    ''' Cylinder1. Box1 and Cylinder1 are skipped when C ≤ 0.
    ''' </summary>
    <InputDouble(4, "C", "", 0.254)> _
    Public C As InputDouble

    ''' <summary>
    ''' D sets the −D/2 base offset used by every group and the plate height D − A, which is
    ''' 0.039624 with the defaults.
    ''' </summary>
    <InputDouble(5, "D", "", 0.801624)> _
    Public D As InputDouble

    ''' <summary>
    ''' E places B1, B2, T1 and T2 at Y = ±E/2 and Box6 at Y = E/2 − 0.02. It also sets the plate
    ''' width B − E, which is 0.041148 with the defaults.
    ''' </summary>
    <InputDouble(6, "E", "", 0.568452)> _
    Public E As InputDouble

    ''' <summary>
    ''' F places B3, B4, T3 and T4 at Z offsets of ±F/2 from the centre plane, and their height is A
    ''' − F.
    ''' </summary>
    <InputDouble(7, "F", "", 0.7239)> _
    Public F As InputDouble

    ''' <summary>
    ''' G places B3, B4, T3 and T4 at Y = ±G/2, and their width is G − B, which is 0.0364 with the
    ''' defaults.
    ''' </summary>
    <InputDouble(8, "G", "", 0.646)> _
    Public G As InputDouble

    ''' <summary>
    ''' H is the Z gap left between Box3 and Box4; each of those strips is (A − H)/2 tall.
    ''' </summary>
    <InputDouble(9, "H", "", 0.5842)> _
    Public H As InputDouble

    <InputDouble(10, "I", "", 0.447802)> _
    Public I As InputDouble

    '**************************************************************************
    'All outputs have to be defined at class level
    '**************************************************************************

    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Disallowed)> _
    Public DatumPoint1 As AssemblyOutput

    '**************************************************************************
    'All aspects have to be defined at class level
    '**************************************************************************
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Builds a 4×4 transform from Euler angles in radians about X, Y and Z, plus a translation. No
    ''' return type is declared, so under Option Strict Off the result comes back as Object and
    ''' callers assign it to Matrix4X4 variables without a cast.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' Half angles are used because a quaternion for a rotation by θ is built from sin(θ/2) and
        ' cos(θ/2).
        Dim sinY As Double = Sin(eulerAngles.Y / 2)
        Dim cosY As Double = Cos(eulerAngles.Y / 2)
        Dim sinZ As Double = Sin(eulerAngles.Z / 2)
        Dim cosZ As Double = Cos(eulerAngles.Z / 2)
        Dim sinX As Double = Sin(eulerAngles.X / 2)
        Dim cosX As Double = Cos(eulerAngles.X / 2)

        ' These two products are shared by quatA and quatD, which both need the Y and Z half-angle
        ' terms together.
        Dim cosYcosZ As Double = cosY * cosZ
        Dim sinYsinZ As Double = sinY * sinZ

        'Quaternions
        Dim quatA As Double = sinX * cosYcosZ - cosX * sinYsinZ
        Dim quatB As Double = cosX * sinY * cosZ + sinX * cosY * sinZ
        Dim quatC As Double = cosX * cosY * sinZ - sinX * sinY * cosZ
        ' quatD is the scalar part and quatA to quatC are the vector part. For zero angles every
        ' sine is 0 and every cosine is 1, giving (0, 0, 0, 1), the identity rotation, which is
        ' what every caller here passes.
        Dim quatD As Double = cosX * cosYcosZ + sinX * sinYsinZ

        ' Elements 0–2, 4–6 and 8–10 hold the rotation from the unit quaternion. For zero angles
        ' this gives 1 at elements 0, 5 and 10 and 0 at the other rotation elements, so the matrix
        ' only translates.
        Dim rMatrix As New Matrix4X4
        ' The quaternion is a product of three axis rotations built from sines and cosines, so it
        ' has unit length, which these formulas require.
        rMatrix.SetIndexValue(0, quatD * quatD + quatA * quatA - quatB * quatB - quatC * quatC)
        rMatrix.SetIndexValue(1, 2 * quatA * quatB + 2 * quatD * quatC)
        rMatrix.SetIndexValue(2, 2 * quatA * quatC - 2 * quatD * quatB)
        rMatrix.SetIndexValue(3, 0)
        rMatrix.SetIndexValue(4, 2 * quatA * quatB - 2 * quatD * quatC)
        rMatrix.SetIndexValue(5, quatD * quatD - quatA * quatA + quatB * quatB - quatC * quatC)
        rMatrix.SetIndexValue(6, 2 * quatB * quatC + 2 * quatD * quatA)
        rMatrix.SetIndexValue(7, 0)
        rMatrix.SetIndexValue(8, 2 * quatA * quatC + 2 * quatD * quatB)
        rMatrix.SetIndexValue(9, 2 * quatB * quatC - 2 * quatD * quatA)
        rMatrix.SetIndexValue(10, quatD * quatD - quatA * quatA - quatB * quatB + quatC * quatC)
        rMatrix.SetIndexValue(11, 0)
        ' The translation goes in elements 12–14 with 15 set to 1, so multiplying two of these
        ' pure translations gives a translation by the sum of their offsets.
        rMatrix.SetIndexValue(12, translation.X)
        rMatrix.SetIndexValue(13, translation.Y)
        rMatrix.SetIndexValue(14, translation.Z)
        rMatrix.SetIndexValue(15, 1)

        Return rMatrix
    End Function

    '''****************************************************************************'''
    ''' <summary>
    '''     Constructs the logic which creates symbol outputs 
    ''' </summary>
    '''****************************************************************************'''
    Protected Overrides Sub ConstructOutputs()
        Try

            ' Among the parts built below, only Cylinder1 is made through this helper; the
            ' extruded plates and boxes are constructed directly.
            Dim Helper As SymbolGeometryHelper = New SymbolGeometryHelper
            'Declaring the worker variables
            Dim matrix = New Matrix4X4
            ' plateMatrix, cylinderMatrix and geometryMatrix are base offsets for the B,
            ' Box/Cylinder and T groups; each part's own offset is composed with one of them.
            Dim plateMatrix = New Matrix4X4
            Dim cylinderMatrix = New Matrix4X4
            Dim geometryMatrix = New Matrix4X4
            Dim translationVector As Vector
            Dim rotationVector As Vector
            Dim outputGeometry As Geometry3d
            Dim positionCollection As Collection(Of Position)

            'CrossBeam
            '--------------------------------------------
            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            ' plateMatrix shifts Z by −D/2. Combined with B1's own −D/2, B1 and B2 end up at Z =
            ' −D, which is −0.801624 with the defaults.
            plateMatrix = GetTransformationMatrix(translationVector, rotationVector)

            ' B1's centre is at Y = E/2, which is 0.284226 with the defaults.
            translationVector = New Vector(0.0, Me.E.Value / 2, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            ' Both operands are pure translations, so the offsets add and the order of the product
            ' does not change the result.
            matrix = plateMatrix * matrix

            ' The helper's active matrix is reset before every part; placement comes instead from
            ' Transform(matrix) applied to each finished geometry.
            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            ' The outline is B − E wide in Y and D − A tall in Z, centred on the local origin, and
            ' the fifth point repeats the first to close it. The defaults give half-sizes of
            ' 0.020574 by 0.019812.
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.E.Value) / 2, (Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, (Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            ' Extrudes the closed outline 0.005 along X, making a thin plate in the local frame
            ' before it is moved.
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.005, True)
            ' Transform is applied to the finished solid, so the outline coordinates above can
            ' stay centred on the origin.
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("B1") = outputGeometry

            '--------------------------------------------

            translationVector = New Vector(0.0, -Me.E.Value / 2, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            ' B2 mirrors B1 across Y = 0, using the same outline and the same plateMatrix base.
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = plateMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.E.Value) / 2, (Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, (Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.005, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("B2") = outputGeometry

            '--------------------------------------------

            translationVector = New Vector(0.0, Me.G.Value / 2, -Me.F.Value / 2)
            ' B3 is centred at Y = G/2 and Z = −F/2 − D/2, which is 0.323 and −0.762762 with the
            ' defaults.
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = plateMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            ' The outline is G − B wide and A − F tall, which is 0.0364 by 0.0381 with the
            ' defaults.
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.G.Value - Me.B.Value) / 2, (Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, (Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.005, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("B3") = outputGeometry

            '--------------------------------------------

            translationVector = New Vector(0.0, -Me.G.Value / 2, -Me.F.Value / 2)
            ' B4 mirrors B3 across Y = 0.
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = plateMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.G.Value - Me.B.Value) / 2, (Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, (Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.005, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("B4") = outputGeometry

            '-------------------------------------------------------------------------------------
            '    Projection of Cross beams in the direction of A
            '-------------------------------------------------------------------------------------
            If Me.C.Value > 0.0 Then

                ' Box1 uses its own −D/2 offset without plateMatrix, so its centre is at Z = −D/2
                ' (−0.400812). It spans Z from −(D + A)/2 to −(D − A)/2, that is −0.781812 to
                ' −0.019812 with the defaults.
                translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
                rotationVector = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(translationVector, rotationVector)

                Helper.SetActiveMatrix(New Matrix4X4())
                positionCollection = New Collection(Of Position)()
                ' A full B by A outline centred on the local origin; the strips below line up with
                ' its edges.
                positionCollection.Add(New Position(0.0, -Me.B.Value / 2, -Me.A.Value / 2, False))
                positionCollection.Add(New Position(0.0, Me.B.Value / 2, -Me.A.Value / 2, False))
                positionCollection.Add(New Position(0.0, Me.B.Value / 2, Me.A.Value / 2, False))
                positionCollection.Add(New Position(0.0, -Me.B.Value / 2, Me.A.Value / 2, False))
                positionCollection.Add(New Position(0.0, -Me.B.Value / 2, -Me.A.Value / 2, False))
                ' The extrusion depth is C rather than a fixed thickness, which puts the block's
                ' front face at X = C, where the strips and Cylinder1 are placed.
                outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), Me.C.Value, True)
                outputGeometry.Transform(matrix)
                Me.SimplePhysical.Outputs("Box1") = outputGeometry
            End If

            '--------------------------------------------

            translationVector = New Vector(0.0, 0.0, 0)
            rotationVector = New Vector(0, 0, 0)
            ' cylinderMatrix is a zero translation, so composing with it leaves each part's own
            ' matrix unchanged.
            cylinderMatrix = GetTransformationMatrix(translationVector, rotationVector)

            ' Box2's Y centre, B/2 − (B − I)/4, puts its outer edge at B/2, flush with Box1's
            ' side, and its inner edge at I/2. The defaults give a centre of 0.2643505 and a half
            ' width of 0.0404495.
            translationVector = New Vector(Me.C.Value, Me.B.Value / 2 - (Me.B.Value - Me.I.Value) / 4, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = cylinderMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            ' (B − I)/2/2 is the half width of a strip (B − I)/2 wide. The strip is A tall, the
            ' same as Box1, and shares Box1's Z centre.
            positionCollection.Add(New Position(0.0, -((Me.B.Value - Me.I.Value) / 2) / 2, -Me.A.Value / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.I.Value) / 2 / 2, -Me.A.Value / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.I.Value) / 2 / 2, Me.A.Value / 2, False))
            positionCollection.Add(New Position(0.0, -((Me.B.Value - Me.I.Value) / 2) / 2, Me.A.Value / 2, False))
            positionCollection.Add(New Position(0.0, -((Me.B.Value - Me.I.Value) / 2) / 2, -Me.A.Value / 2, False))
            ' These strips are 0.01 thick along X, twice the thickness of the plates.
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.01, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("Box2") = outputGeometry

            '--------------------------------------------

            translationVector = New Vector(Me.C.Value, 0, -(Me.A.Value - Me.H.Value) / 4 - (Me.D.Value - Me.A.Value) / 2)
            ' Box3's Z centre, −(A − H)/4 − (D − A)/2, puts its top edge at −(D − A)/2, flush with
            ' Box1's top. The defaults give a centre of −0.064262 and a half height of 0.04445.
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = cylinderMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            ' The strip is B wide, spanning Box1's full width, and (A − H)/2 tall.
            positionCollection.Add(New Position(0.0, -Me.B.Value / 2, -((Me.A.Value - Me.H.Value) / 2) / 2, False))
            positionCollection.Add(New Position(0.0, Me.B.Value / 2, -((Me.A.Value - Me.H.Value) / 2) / 2, False))
            positionCollection.Add(New Position(0.0, Me.B.Value / 2, (Me.A.Value - Me.H.Value) / 2 / 2, False))
            positionCollection.Add(New Position(0.0, -Me.B.Value / 2, (Me.A.Value - Me.H.Value) / 2 / 2, False))
            positionCollection.Add(New Position(0.0, -Me.B.Value / 2, -((Me.A.Value - Me.H.Value) / 2) / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.01, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("Box3") = outputGeometry

            '--------------------------------------------

            translationVector = New Vector(Me.C.Value, 0, -(Me.A.Value - Me.H.Value) / 4 - (Me.D.Value - Me.A.Value) / 2 - Me.H.Value - (Me.A.Value - Me.H.Value) / 2)
            ' Box4 is moved a further H + (A − H)/2 down from Box3. Its bottom edge is then at −(D
            ' + A)/2, flush with Box1's bottom, and exactly H separates Box3 from Box4. The
            ' defaults give a centre of −0.737362.
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = cylinderMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            positionCollection.Add(New Position(0.0, -Me.B.Value / 2, -((Me.A.Value - Me.H.Value) / 2) / 2, False))
            positionCollection.Add(New Position(0.0, Me.B.Value / 2, -((Me.A.Value - Me.H.Value) / 2) / 2, False))
            positionCollection.Add(New Position(0.0, Me.B.Value / 2, (Me.A.Value - Me.H.Value) / 2 / 2, False))
            positionCollection.Add(New Position(0.0, -Me.B.Value / 2, (Me.A.Value - Me.H.Value) / 2 / 2, False))
            positionCollection.Add(New Position(0.0, -Me.B.Value / 2, -((Me.A.Value - Me.H.Value) / 2) / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.01, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("Box4") = outputGeometry

            '--------------------------------------------

            translationVector = New Vector(Me.C.Value, -(Me.B.Value / 2 - (Me.B.Value - Me.I.Value) / 4), -Me.D.Value / 2)
            ' Box5 mirrors Box2 across Y = 0, so its inner edge is at −I/2 and the gap between
            ' Box2 and Box5 is I.
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = cylinderMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            positionCollection.Add(New Position(0.0, -((Me.B.Value - Me.I.Value) / 2) / 2, -Me.A.Value / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.I.Value) / 2 / 2, -Me.A.Value / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.I.Value) / 2 / 2, Me.A.Value / 2, False))
            positionCollection.Add(New Position(0.0, -((Me.B.Value - Me.I.Value) / 2) / 2, Me.A.Value / 2, False))
            positionCollection.Add(New Position(0.0, -((Me.B.Value - Me.I.Value) / 2) / 2, -Me.A.Value / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.01, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("Box5") = outputGeometry


            '-------------------------------------------------------------------------------------
            '    Projection of the small bolts
            '-------------------------------------------------------------------------------------

            translationVector = New Vector(Me.C.Value + (Me.C.Value * 0.1), Me.E.Value / 2 - 0.02, -Me.D.Value / 2 - 0.03)
            ' Box6 sits at X = 1.1 × C (0.2794 with the defaults), 0.02 inside E/2 in Y and 0.03
            ' below −D/2 in Z. It has no C check, so when C is 0 it lies at X = 0.
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = cylinderMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            ' A fixed 0.01 by 0.1 outline that does not depend on any input.
            positionCollection.Add(New Position(0.0, -0.005, -0.05, False))
            positionCollection.Add(New Position(0.0, 0.005, -0.05, False))
            positionCollection.Add(New Position(0.0, 0.005, 0.05, False))
            positionCollection.Add(New Position(0.0, -0.005, 0.05, False))
            positionCollection.Add(New Position(0.0, -0.005, -0.05, False))

            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.005, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("Box6") = outputGeometry


            '-------------------------------------------------------------------------------------
            '    Projection of Cylinders
            '-------------------------------------------------------------------------------------
            If (Me.C.Value * 0.1) > 0.0 Then

                ' Cylinder1 is created only when C × 0.1 is positive, which is exactly when C > 0.
                ' Its local origin is at X = C, and C × 0.1 equals the X distance from there to
                ' Box6.
                translationVector = New Vector(Me.C.Value, Me.E.Value / 2 - 0.02, -Me.D.Value / 2)
                rotationVector = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(translationVector, rotationVector)

                matrix = cylinderMatrix * matrix

                Helper.SetActiveMatrix(New Matrix4X4())

                ' CreateCylinder gets OccurrenceConnection and the sizes 0.005 and C × 0.1. The
                ' result is then positioned by Transform like the other parts.
                outputGeometry = Helper.CreateCylinder(OccurrenceConnection, 0.005, Me.C.Value * 0.1)

                outputGeometry.Transform(matrix)
                Me.SimplePhysical.Outputs("Cylinder1") = outputGeometry
            End If

            '-------------------------------------------------------------------------------------
            '    Projection in the B direction
            '-------------------------------------------------------------------------------------
            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            ' geometryMatrix shifts Z by −D/2. With part offsets of +D/2 (T1, T2) or +F/2 (T3,
            ' T4), the T parts mirror B1 to B4 about Z = −D/2, which is Box1's centre plane.
            geometryMatrix = GetTransformationMatrix(translationVector, rotationVector)

            ' The net offset is (0, E/2, 0), so T1 lies at Z = 0, opposite B1 at Z = −D.
            translationVector = New Vector(0.0, Me.E.Value / 2, Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = geometryMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.E.Value) / 2, (Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, (Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.005, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("T1") = outputGeometry

            '===========================

            translationVector = New Vector(0.0, -Me.E.Value / 2, Me.D.Value / 2)
            ' T2 mirrors T1 across Y = 0.
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = geometryMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.B.Value - Me.E.Value) / 2, (Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, (Me.D.Value - Me.A.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.B.Value - Me.E.Value) / 2, -(Me.D.Value - Me.A.Value) / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.005, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("T2") = outputGeometry

            '----------------------------------------------

            translationVector = New Vector(0.0, Me.G.Value / 2, Me.F.Value / 2)
            ' T3 ends up at Z = F/2 − D/2, which is −0.038862 with the defaults, mirroring B3's
            ' −F/2 − D/2.
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = geometryMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.G.Value - Me.B.Value) / 2, (Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, (Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.005, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("T3") = outputGeometry

            '----------------------------------------

            translationVector = New Vector(0.0, -Me.G.Value / 2, Me.F.Value / 2)
            ' T4 mirrors T3 across Y = 0.
            rotationVector = New Vector(0, 0, 0)
            matrix = GetTransformationMatrix(translationVector, rotationVector)

            matrix = geometryMatrix * matrix

            Helper.SetActiveMatrix(New Matrix4X4())
            positionCollection = New Collection(Of Position)()
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, (Me.G.Value - Me.B.Value) / 2, (Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, (Me.A.Value - Me.F.Value) / 2, False))
            positionCollection.Add(New Position(0.0, -(Me.G.Value - Me.B.Value) / 2, -(Me.A.Value - Me.F.Value) / 2, False))
            outputGeometry = New Projection3d(New LineString3d(positionCollection), New Vector(1, 0, 0), 0.005, True)
            outputGeometry.Transform(matrix)
            Me.SimplePhysical.Outputs("T4") = outputGeometry

            '-------------------------------------------------------------------------------------
            '    Projection of B11  Projection of cross beams1
            '-------------------------------------------------------------------------------------
            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            plateMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0)
            rotationVector = New Vector(0, 0, 0)
            cylinderMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            geometryMatrix = GetTransformationMatrix(translationVector, rotationVector)


            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            plateMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0)
            rotationVector = New Vector(0, 0, 0)
            cylinderMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            geometryMatrix = GetTransformationMatrix(translationVector, rotationVector)


            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            plateMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0)
            rotationVector = New Vector(0, 0, 0)
            cylinderMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            geometryMatrix = GetTransformationMatrix(translationVector, rotationVector)


            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            plateMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0)
            rotationVector = New Vector(0, 0, 0)
            cylinderMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            geometryMatrix = GetTransformationMatrix(translationVector, rotationVector)


            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            plateMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0)
            rotationVector = New Vector(0, 0, 0)
            cylinderMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            geometryMatrix = GetTransformationMatrix(translationVector, rotationVector)


            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            plateMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0)
            rotationVector = New Vector(0, 0, 0)
            cylinderMatrix = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, -Me.D.Value / 2)
            rotationVector = New Vector(0, 0, 0)
            geometryMatrix = GetTransformationMatrix(translationVector, rotationVector)

        Catch ex As Exception
            '***************************************************************************************
            'Rethrow the exception.
            '***************************************************************************************
            Throw
        End Try
    End Sub

    '''****************************************************************************'''
    ''' <summary>
    '''     Evaluates the assembly business object to determine the composite logic and variability. 
    '''     This method also creates all outputs (Part, Assembly Parts, Occurrences, Primitives) and aspects 
    ''' </summary>
    '''****************************************************************************'''
    Public Overrides Sub EvaluateAssembly()
        Try
            'Get Equipment
            _equipment = CType(Occurrence, Equipment)

            ' Create/Evaluate the DatumPoint1 shape.
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' There are three cases. With no output yet, the datum is created. An existing
                ' output is re-evaluated unless the user controls its behavior. A datum the user
                ' has deleted is left alone by the outer check.
                If DatumPoint1.Output Is Nothing Then
                    ' CreateDatumPoint1 already positions the new shape, so no separate evaluation
                    ' call is needed on this path.
                    DatumPoint1.Output = CreateDatumPoint1()

                Else
                    ' An output under user control keeps whatever position the user gave it.
                    If IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If

                End If
                ' This is recomputed on every evaluation, so independent deletion is allowed
                ' exactly while the user controls the datum.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            'Required for Custom Content Behavior
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            '***************************************************************************************
            'Rethrow the exception.
            '***************************************************************************************
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the datum as a GenericShape named DatumPoint1 in the Structural aspect, then runs
    ''' the same positioning used by later re-evaluations. A new datum and an updated one therefore
    ''' end up in the same place.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim origin As Position = New Position(0, 0, 0)
        Dim datum As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Structural, AxisDirection.Along, origin, False)
        Dim result As BusinessObject = datum
        EvaluateDatumPoint1(result)
        ' NOTE:
        '     Datum point connections are not published.  This is in order to prevent inadvertent snapping to
        '     the connections.  If it is desired to have publish/snaps on this object, then it has to be done
        '     within the part content (and reference data such as CodeListMetaData.xml, GraphicPartConfigurationMapping.xml, etc.
        Return result
    End Function

    ''' <summary>
    ''' Casts the stored output back to GenericShape, which throws if it is another type, and places
    ''' it at (0, 0, 0) relative to its parent on every call.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal datumObject As BusinessObject)
        Dim datum As GenericShape = CType(datumObject, GenericShape)
        ' The datum point is a pseudo child of the Equipment (doesn't derive from the Equipment, but evaluates based on it)...
        Dim origin As Position = New Position(0, 0, 0)
        ' CreateReferenceChildren.DatumPoint1=Point1(NOT PROJECTED BY DEFAULT)
        SetChildPositonRelativeToParent(datum, origin)
    End Sub

    Private Function ArcTan(ByVal value As Double) As Double
        Dim result As Double
        result = Atan(value)
        Return result
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG. EvaluateAssembly calls it with the occurrence after the datum
    ''' point is handled, including when the datum has been deleted by the user.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

End Class
