' Builds the 3D shape of one piece of equipment from three length inputs. It also keeps one datum
' point for it. ConstructOutputs makes each piece the same way: a five-point closed rectangle in
' the YZ plane, projected along +X. The piece is then moved by a matrix and stored under a name in
' the Physical aspect. Each piece's matrix is a group matrix multiplied by the piece's own matrix,
' and both come from GetTransformationMatrix. So a group matrix must be set before the pieces that
' use it. EvaluateAssembly runs apart from the drawing: it creates or re-places the datum point
' and then calls the weight and CG hook.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The Physical aspect gets up to fifteen named entries: Leg1 to Leg6, plus Box1, Box2, Box3, Box4,
''' Box5, Box9, Box10, Box11 and Box12. The reference aspect gets one datum shape. Each entry is
''' written only when its size guard in ConstructOutputs passes.
''' </summary>
<VariableOutputs(), CacheOption(CacheOptionType.Cached), SymbolVersion("1.0.0.0")>
Public Class XDT
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region " Inherited and Custom Classes "
    'NOTE:: Inherited and Custom classes used in the inputs must be placed here.

#End Region

#Region "Private Member Variables "
    'NOTE:: Member variables to be used for storing references and such within the scope of this class must be placed here.
    Private _equipment As Equipment
#End Region

#Region "Input Declarations "
    'NOTE:: Any inputs that you want must be declared here as Public variables.
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Despite its label, this value is used as the extrusion length along X for every leg and for
    ''' Box1. It also sets the X offset of the second leg group. It supplies the narrow widths
    ''' D*0.025 of the side plates and D*0.2 of the two brackets. The guard D &gt; 0 decides whether
    ''' any legs and Box1 are drawn at all.
    ''' </summary>
    <InputDouble(2, "DimTfD", "Transformer Height", 0.21082)> Public DimTfD As InputDouble
    ''' <summary>
    ''' This value sets the Z extents of the shapes. With the default 0.34036, Box1 is H*0.8125 =
    ''' 0.2765 tall, the side plates are H*0.6 = 0.2042 or H*0.6875 = 0.2340 tall, and the legs sit
    ''' near Z = -H*0.385 to -H*0.49.
    ''' </summary>
    <InputDouble(3, "DimTfH", "Transformer Width", 0.34036)> Public DimTfH As InputDouble
    ''' <summary>
    ''' This value sets the Y extents of the shapes. With the default 0.4064, Box1 is W*0.8 =
    ''' 0.32512 wide. The side plates sit at ±W*0.4 = ±0.16256, ±W*0.43 = ±0.174752 and ±W*0.46 =
    ''' ±0.186944. The legs are W*0.1 = 0.04064 wide.
    ''' </summary>
    <InputDouble(4, "DimTfW", "Transformer Depth", 0.4064)> Public DimTfW As InputDouble
#End Region

#Region " Output Declarations "
    'Outputs are for HardPoints, Physical Aspect, DatumPoints, Custom Interface Aspect Ports, Connections and computed values to be transferred from EvaluateAssembly to ConstructOutputs.
    'Weight CoG computed values should also be listed here as public variables.
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.NonStandard)> Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' ConstructOutputs fills this aspect through its Outputs collection, keyed by the piece names.
    ''' Each key is assigned at most once per call.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition
#End Region

#Region " Helper Functions "
    'NOTE: Define custom classes, enumerations, constants and methods here to be used in this script.
    ' Piping port class was added in case you want to output pipe ports.
    Private Class PipingPort
        ''' <summary>
        ''' The fields copy the same-named PipePortDef properties one for one. NPD and NPDUnitType
        ''' are the exceptions, together with the two derived fields FlangeProjection and
        ''' SeatingDepth, which the constructor fills conditionally.
        ''' </summary>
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
        ''' Takes a snapshot of the port definition's values at construction time. Later changes to
        ''' pipePortDef do not reach these fields.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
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
            ' The nominal diameter is split into its numeric size and its unit type, so the two
            ' are kept as separate fields.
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

    Private Function GetTransformationMatrix(ByVal translation As Vector,
        ByVal eulerAngles As Vector) As Object

        ' Quaternions need the sine and cosine of half each angle. This pair uses Y, the next
        ' pair Z and the last pair X. For example, Y = Math.PI gives sinY = 1 and cosY = 0.
        Dim sinY As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosY As Double = Math.Cos(eulerAngles.Y / 2)

        Dim sinZ As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosZ As Double = Math.Cos(eulerAngles.Z / 2)

        Dim sinX As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosX As Double = Math.Cos(eulerAngles.X / 2)

        ' These two products are reused by quatX and quatW, so each is computed once.
        Dim cosY_cosZ As Double = cosY * cosZ
        Dim sinY_sinZ As Double = sinY * sinZ

        ' These follow the common formula for a rotation about X, then Y, then Z combined into one
        ' quaternion. Because each half-angle factor is a unit quaternion, the result has unit
        ' length and the matrix below is a pure rotation with no scaling.
        Dim quatX As Double = sinX * cosY_cosZ - cosX * sinY_sinZ
        Dim quatY As Double = cosX * sinY * cosZ + sinX * cosY * sinZ
        Dim quatZ As Double = cosX * cosY * sinZ - sinX * sinY * cosZ
        Dim quatW As Double = cosX * cosY_cosZ + sinX * sinY_sinZ

        Dim transformationMatrix As New Matrix4X4
        'first row
        transformationMatrix.SetIndexValue(0, quatW * quatW + quatX * quatX - quatY * quatY - quatZ * quatZ)
        transformationMatrix.SetIndexValue(1, 2 * quatX * quatY + 2 * quatW * quatZ)
        transformationMatrix.SetIndexValue(2, 2 * quatX * quatZ - 2 * quatW * quatY)
        ' Elements 3, 7 and 11 stay 0 and element 15 is 1. So the last column is (0, 0, 0, 1) and
        ' the translation lives only in the fourth row.
        transformationMatrix.SetIndexValue(3, 0)

        'second row
        transformationMatrix.SetIndexValue(4, 2 * quatX * quatY - 2 * quatW * quatZ)
        transformationMatrix.SetIndexValue(5, quatW * quatW - quatX * quatX + quatY * quatY - quatZ * quatZ)
        transformationMatrix.SetIndexValue(6, 2 * quatY * quatZ + 2 * quatW * quatX)
        transformationMatrix.SetIndexValue(7, 0)

        'third row
        transformationMatrix.SetIndexValue(8, 2 * quatX * quatZ + 2 * quatW * quatY)
        transformationMatrix.SetIndexValue(9, 2 * quatY * quatZ - 2 * quatW * quatX)
        transformationMatrix.SetIndexValue(10, quatW * quatW - quatX * quatX - quatY * quatY + quatZ * quatZ)
        transformationMatrix.SetIndexValue(11, 0)

        'fourth row
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(15, 1)

        ' The matrix is returned as Object. Each caller in ConstructOutputs assigns the result
        ' straight to a Matrix4X4 variable.
        Return transformationMatrix

    End Function

#Region " Construct Outputs "
    ''' <summary>
    ''' Used to graphically construct outputs such as symbols, ports, aspects.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ConstructOutputs()
        'NOTE: Only code necessary to construct outputs (such as symbols, ports, aspects.)
        'should be added here to avoid performance issues or infinite recursion.
        'Other calls should be added to the EvaluateAssembly module.
        Try
            Dim symbolGeometryHelper As New SymbolGeometryHelper

            'First Equipment
            '***************
            'Transformer

            Dim translation As New Vector()
            Dim eulerAngles As New Vector()
            ' RotMatrixCyl places the first leg group (Leg1 to Leg3). RotMatrixBox first places
            ' the second leg group (Leg4 to Leg6) and is later reset to identity for all Box
            ' pieces. RotMatrixPipe is rebuilt for every single piece.
            Dim RotMatrixPipe As New Matrix4X4()
            Dim RotMatrixCyl As New Matrix4X4()
            Dim RotMatrixCone As New Matrix4X4()
            Dim RotMatrixBox As New Matrix4X4()

            ' This group offset is pure translation along Y by W*0.4 - W*0.025 = W*0.375. With W =
            ' 0.4064 that is 0.1524.
            translation = New Vector(0, DimTfW.Value * 0.4 - (DimTfW.Value * 0.1 / 4), 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCyl = GetTransformationMatrix(translation, eulerAngles)

            ' Every leg and Box1 is extruded by DimTfD. A zero or negative depth therefore skips
            ' the whole shape, and its named output is not written.
            If DimTfD.Value > 0 Then
                ' Leg1's own offset. Y = -W*0.05 = -0.02032, which puts the rectangle's edge at
                ' the group line. Z = -H*0.01 - H*0.375 = -0.1310386 with the defaults, which puts
                ' its top face at -H*0.375.
                translation = New Vector(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2 - DimTfH.Value * 0.375)
                ' A half turn about Y maps x to -x and z to -z (matrix diagonal -1, 1, -1). So the
                ' +X projection runs back toward -X from the piece's origin.
                eulerAngles = New Vector(0, Math.PI, 0)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixCyl * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                ' The five corners trace a closed rectangle in the YZ plane at x = 0. It is W*0.1
                ' wide (±0.02032) and H*0.02 tall (±0.0034036). The fifth point repeats the first
                ' to close the loop.
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                ' The rectangle is swept along +X for DimTfD (0.21082 by default) to form a solid
                ' bar. The piece matrix then places that bar.
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfD.Value, True)
                ' Transform changes profile0 in place before it is stored, so the output already
                ' holds its final position.
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Leg1") = profile0
            End If

            If DimTfD.Value > 0 Then
                ' Same bar as Leg1 but lower. Z = H*0.01 - H*0.5 = -0.1667764 with the defaults,
                ' which puts its bottom face at -H*0.5.
                translation = New Vector(0, -DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2 - DimTfH.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI, 0)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixCyl * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfD.Value, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Leg2") = profile0

            End If

            If DimTfD.Value > 0 Then
                ' Leg3 stands between Leg1 and Leg2. Its profile is sized from H in both
                ' directions: H*0.02 wide along Y and H*0.125 tall along Z. Its centre Z =
                ' H*0.0625 - H*0.5 = -H*0.4375, so it spans -H*0.5 to -H*0.375. That exactly spans
                ' Leg2's bottom face to Leg1's top face.
                translation = New Vector(0, DimTfH.Value * 0.02 / 2 - DimTfW.Value * 0.1, DimTfH.Value * 0.125 / 2 - DimTfH.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI, 0)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixCyl * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfH.Value * 0.02 / 2, -DimTfH.Value * 0.125 / 2, False))
                positions0.Add(New Position(0, DimTfH.Value * 0.02 / 2, -DimTfH.Value * 0.125 / 2, False))
                positions0.Add(New Position(0, DimTfH.Value * 0.02 / 2, DimTfH.Value * 0.125 / 2, False))
                positions0.Add(New Position(0, -DimTfH.Value * 0.02 / 2, DimTfH.Value * 0.125 / 2, False))
                positions0.Add(New Position(0, -DimTfH.Value * 0.02 / 2, -DimTfH.Value * 0.125 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfD.Value, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Leg3") = profile0

            End If

            ' The second leg group is moved by -DimTfD in X and by -W*0.375 in Y, and it turns
            ' half a turn about Z, which negates x and y. So Leg4 to Leg6 repeat Leg1 to Leg3 on
            ' the opposite side of the body.
            translation = New Vector(-DimTfD.Value, -DimTfW.Value * 0.4 + DimTfW.Value * 0.1 / 4, 0)
            eulerAngles = New Vector(0, 0, Math.PI)
            RotMatrixBox = GetTransformationMatrix(translation, eulerAngles)

            ' Leg4 to Leg6 reuse the exact local offsets and profiles of Leg1 to Leg3. Only the
            ' group matrix RotMatrixBox differs.
            If DimTfD.Value > 0 Then
                translation = New Vector(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2 - DimTfH.Value * 0.375)
                eulerAngles = New Vector(0, Math.PI, 0)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfD.Value, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Leg4") = profile0
            End If

            If DimTfD.Value > 0 Then
                translation = New Vector(0, -DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2 - DimTfH.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI, 0)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, DimTfH.Value * 0.02 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 / 2, -DimTfH.Value * 0.02 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfD.Value, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Leg5") = profile0

            End If

            If DimTfD.Value > 0 Then
                translation = New Vector(0, DimTfH.Value * 0.02 / 2 - DimTfW.Value * 0.1, DimTfH.Value * 0.125 / 2 - DimTfH.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI, 0)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfH.Value * 0.02 / 2, -DimTfH.Value * 0.125 / 2, False))
                positions0.Add(New Position(0, DimTfH.Value * 0.02 / 2, -DimTfH.Value * 0.125 / 2, False))
                positions0.Add(New Position(0, DimTfH.Value * 0.02 / 2, DimTfH.Value * 0.125 / 2, False))
                positions0.Add(New Position(0, -DimTfH.Value * 0.02 / 2, DimTfH.Value * 0.125 / 2, False))
                positions0.Add(New Position(0, -DimTfH.Value * 0.02 / 2, -DimTfH.Value * 0.125 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfD.Value, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Leg6") = profile0

            End If

            ' RotMatrixBox is reset to the identity here. The products on the Box pieces below
            ' therefore reduce to the piece matrix alone. Moving this reset below any Box piece
            ' would drag that piece with the second leg group.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixBox = GetTransformationMatrix(translation, eulerAngles)

            If DimTfD.Value > 0 Then
                ' Box1 is the main body. It is raised by H*0.03125 (0.0106 by default), and the
                ' half turn about Y sends its DimTfD extrusion toward -X.
                translation = New Vector(0, 0, DimTfH.Value * 0.03125)
                eulerAngles = New Vector(0, -Math.PI, 0)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                ' The body's cross-section is W*0.8 by H*0.8125. With the defaults that is Y
                ' ±0.16256 and Z ±0.13827.
                positions0.Add(New Position(0, -DimTfW.Value * 0.8 / 2, -DimTfH.Value * 0.8125 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.8 / 2, -DimTfH.Value * 0.8125 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.8 / 2, DimTfH.Value * 0.8125 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.8 / 2, DimTfH.Value * 0.8125 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.8 / 2, -DimTfH.Value * 0.8125 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfD.Value, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Box1") = profile0
            End If

            ' This guard reduces to W > 0. The plate is extruded by W*0.03 (0.012192 by default),
            ' and the output would be empty otherwise.
            If DimTfW.Value * 0.1 * 0.3 > 0 Then
                ' Box10 sits just outside the body's -Y face at Y = -W*0.4 - W*0.03 = -0.174752,
                ' and its X is pulled back by half the plate width, D*0.0125. Box3 is its mirror
                ' at +Y.
                translation = New Vector(-DimTfD.Value * 0.025 / 2, -DimTfW.Value * 0.8 / 2 - DimTfW.Value * 0.1 * 0.3, DimTfH.Value * 0.125 / 4)
                ' A quarter turn about Z swings the +X extrusion into the Y direction. The W-based
                ' length becomes the plate's thickness across Y, and the D*0.025 profile side lies
                ' along X.
                eulerAngles = New Vector(0, 0, -Math.PI / 2)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfW.Value * 0.1 * 0.3, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Box10") = profile0
            End If

            ' Box11 is the outermost plate on the -Y side, at -W*0.46 (-0.186944 by default). It
            ' is thicker (W*0.04 = 0.016256) and taller (H*0.6875) than Box10. The guard again
            ' reduces to W > 0.
            If DimTfW.Value * 0.1 * 0.4 > 0 Then
                translation = New Vector(-DimTfD.Value * 0.025 / 2, -DimTfW.Value * 0.8 / 2 - DimTfW.Value * 0.1 * 0.6, DimTfH.Value * 0.125 / 4)
                eulerAngles = New Vector(0, 0, -Math.PI / 2)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfW.Value * 0.1 * 0.4, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Box11") = profile0
            End If

            ' This guard reduces to H > 0, because H*0.125 is this bracket's extrusion length.
            If DimTfH.Value * 0.125 > 0 Then
                ' Box12 is centred at X = -D/2 and Z = H*0.375 (0.127635 by default). It sits on
                ' the -Y side at -(W*0.015 + W*0.4) = -0.168656, which is the middle of the first
                ' plate's thickness.
                translation = New Vector(-DimTfD.Value / 2, -DimTfW.Value * 0.1 * 0.3 / 2 - DimTfW.Value * 0.8 / 2, DimTfH.Value * 0.375)
                ' A quarter turn of -PI/2 about Y gives elements 0 and 10 = 0 and 2 and 8 = ±1.
                ' This carries the +X extrusion onto the Z axis, so the bracket's H*0.125 length
                ' runs along Z.
                eulerAngles = New Vector(0, -Math.PI / 2, 0)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 * 0.3 / 2, -DimTfD.Value * 0.2 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 * 0.3 / 2, -DimTfD.Value * 0.2 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 * 0.3 / 2, DimTfD.Value * 0.2 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 * 0.3 / 2, DimTfD.Value * 0.2 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 * 0.3 / 2, -DimTfD.Value * 0.2 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfH.Value * 0.125, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Box12") = profile0
            End If

            ' Box2 is the innermost plate on the +Y side. It starts at the body face Y = W*0.4 and
            ' is raised by H*0.03125. The +PI/2 turn about Z sends its thickness the opposite way
            ' from the -Y plates. Box9 is its mirror at -W*0.4.
            If DimTfW.Value * 0.1 * 0.3 > 0 Then
                translation = New Vector(-DimTfD.Value * 0.025 / 2, DimTfW.Value * 0.8 / 2, DimTfH.Value * 0.03125)
                eulerAngles = New Vector(0, 0, Math.PI / 2)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfW.Value * 0.1 * 0.3, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Box2") = profile0
            End If

            ' Box3 is the second plate at +W*0.43. It is H*0.6 tall and raised by H*0.125/4, which
            ' equals the same H*0.03125 used elsewhere.
            If DimTfW.Value * 0.1 * 0.3 > 0 Then
                translation = New Vector(-DimTfD.Value * 0.025 / 2, DimTfW.Value * 0.8 / 2 + DimTfW.Value * 0.1 * 0.3, DimTfH.Value * 0.125 / 4)
                eulerAngles = New Vector(0, 0, Math.PI / 2)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfW.Value * 0.1 * 0.3, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Box3") = profile0
            End If

            ' Box4 is the outer +Y plate at W*0.46. It mirrors Box11 in height H*0.6875 and
            ' thickness W*0.04.
            If DimTfW.Value * 0.1 * 0.4 > 0 Then
                translation = New Vector(-DimTfD.Value * 0.025 / 2, DimTfW.Value * 0.8 / 2 + DimTfW.Value * 0.1 * 0.6, DimTfH.Value * 0.125 / 4)
                eulerAngles = New Vector(0, 0, Math.PI / 2)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfW.Value * 0.1 * 0.4, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Box4") = profile0
            End If

            ' Box5 mirrors Box12 on the +Y side at Y = W*0.015 + W*0.4. It uses the same -PI/2
            ' turn about Y, which makes its H*0.125 extrusion run along Z.
            If DimTfH.Value * 0.125 > 0 Then
                translation = New Vector(-DimTfD.Value / 2, DimTfW.Value * 0.1 * 0.3 / 2 + DimTfW.Value * 0.8 / 2, DimTfH.Value * 0.375)
                eulerAngles = New Vector(0, -Math.PI / 2, 0)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 * 0.3 / 2, -DimTfD.Value * 0.2 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 * 0.3 / 2, -DimTfD.Value * 0.2 / 2, False))
                positions0.Add(New Position(0, DimTfW.Value * 0.1 * 0.3 / 2, DimTfD.Value * 0.2 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 * 0.3 / 2, DimTfD.Value * 0.2 / 2, False))
                positions0.Add(New Position(0, -DimTfW.Value * 0.1 * 0.3 / 2, -DimTfD.Value * 0.2 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfH.Value * 0.125, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Box5") = profile0
            End If

            ' Box9 mirrors Box2 on the -Y side at -W*0.4. Its turn about Z is -PI/2, matching
            ' Box10 and Box11, so all three -Y plates point their thickness the same way.
            If DimTfW.Value * 0.1 * 0.3 > 0 Then
                translation = New Vector(-DimTfD.Value * 0.025 / 2, -DimTfW.Value * 0.8 / 2, DimTfH.Value * 0.03125)
                eulerAngles = New Vector(0, 0, -Math.PI / 2)
                RotMatrixPipe = GetTransformationMatrix(translation, eulerAngles)
                RotMatrixPipe = RotMatrixBox * RotMatrixPipe

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions0 As Collection(Of Position) = New Collection(Of Position)()
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, DimTfH.Value * 0.6875 / 2, False))
                positions0.Add(New Position(0, -DimTfD.Value * 0.025 / 2, -DimTfH.Value * 0.6875 / 2, False))
                Dim lineString0 As ICurve = New LineString3d(positions0)
                Dim profile0 As Geometry3d = New Projection3d(lineString0, New Vector(1, 0, 0), DimTfW.Value * 0.1 * 0.3, True)
                profile0.Transform(RotMatrixPipe)

                SimplePhysical.Outputs("Box9") = profile0
            End If

            'End First Equipment
            '*******************************************


            'Start Second equipment
            '**********************

            translation = New Vector(0, DimTfW.Value * 0.4 - (DimTfW.Value * 0.1 / 4), 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCyl = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimTfD.Value, -DimTfW.Value * 0.4 + DimTfW.Value * 0.1 / 4, 0)
            eulerAngles = New Vector(0, 0, Math.PI)
            RotMatrixBox = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCone = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimTfW.Value * 0.4 - (DimTfW.Value * 0.1 / 4), 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCyl = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimTfD.Value, -DimTfW.Value * 0.4 + DimTfW.Value * 0.1 / 4, 0)
            eulerAngles = New Vector(0, 0, Math.PI)
            RotMatrixBox = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCone = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimTfW.Value * 0.4 - (DimTfW.Value * 0.1 / 4), 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCyl = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimTfD.Value, -DimTfW.Value * 0.4 + DimTfW.Value * 0.1 / 4, 0)
            eulerAngles = New Vector(0, 0, Math.PI)
            RotMatrixBox = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCone = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimTfW.Value * 0.4 - (DimTfW.Value * 0.1 / 4), 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCyl = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimTfD.Value, -DimTfW.Value * 0.4 + DimTfW.Value * 0.1 / 4, 0)
            eulerAngles = New Vector(0, 0, Math.PI)
            RotMatrixBox = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCone = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimTfW.Value * 0.4 - (DimTfW.Value * 0.1 / 4), 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCyl = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimTfD.Value, -DimTfW.Value * 0.4 + DimTfW.Value * 0.1 / 4, 0)
            eulerAngles = New Vector(0, 0, Math.PI)
            RotMatrixBox = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCone = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimTfW.Value * 0.4 - (DimTfW.Value * 0.1 / 4), 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCyl = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimTfD.Value, -DimTfW.Value * 0.4 + DimTfW.Value * 0.1 / 4, 0)
            eulerAngles = New Vector(0, 0, Math.PI)
            RotMatrixBox = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCone = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimTfW.Value * 0.4 - (DimTfW.Value * 0.1 / 4), 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCyl = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimTfD.Value, -DimTfW.Value * 0.4 + DimTfW.Value * 0.1 / 4, 0)
            eulerAngles = New Vector(0, 0, Math.PI)
            RotMatrixBox = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RotMatrixCone = GetTransformationMatrix(translation, eulerAngles)

        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace. Callers
            ' therefore see the same error as if no Try existed.
            Throw
        End Try
    End Sub
#End Region

#Region " Evaluate "
    ''' <summary>
    ''' Performs the non-graphical evaluation of the assembly outputs.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub EvaluateAssembly()
        ' Every failure is rethrown unchanged, as in ConstructOutputs.
        Try
            'NOTE: EvaluateAssembly is used to perform all calculations and other non-graphical processing.
            'The EvaluateAssembly routine is automatically called whenever any input value is changed.
            _equipment = Occurrence
            'Creating Datum Points - Custom Interface
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' The first evaluation creates the datum, and CreateDatumPoint1 also places it at
                ' once. Later evaluations only re-place it, and they skip even that once the user
                ' controls its behaviour.
                If DatumPoint1.Output Is Nothing Then
                    ' Nothing is assigned when the user has deleted the output, because the whole
                    ' block is skipped by the HasBeenDeletedByUser test.
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    ' This re-applies the origin position, which undoes any move of a datum the
                    ' user does not control.
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                'Setting CanDeleteIndependently property for AssemblyOutput to true only in case of UserControlled
                'otherwise it would throw an exception saying- object graph has combined outputs
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'Evaluating WeightCG
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    'Creating Custom Interface Datum
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum is created at the local origin and uses the X axis direction, in the reference
        ' aspect rather than the Physical one.
        Dim translation As New Position(0, 0, 0)
        ' The shape is created under the name DatumPoint1. The same object is returned as the
        ' assembly output, so the output and the shape are one instance.
        Dim datumPtAtReference As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Reference, AxisDirection.X, translation, False)
        'CreateDatumShape returns reference to the BusinessObject that is being created.
        Dim businessObject As BusinessObject = datumPtAtReference

        'Evaluating Custom Interface Datum
        EvaluateDatumPoint1(businessObject)

        ' The object returned here is already positioned by EvaluateDatumPoint1. EvaluateAssembly
        ' stores it directly in DatumPoint1.Output.
        Return businessObject
    End Function

    'Setting Position for Custom Interface Port Datum
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        ' The implicit conversion assumes the business object is the GenericShape created by
        ' CreateDatumPoint1. Any other type would fail at this cast.
        Dim datumPoint As GenericShape = businessObject 'Down casting from BusinessObject
        Dim datumPosition As New Position(0, 0, 0)
        ' The datum is fixed at (0, 0, 0) in the parent's frame. This is the same point that
        ' ConstructOutputs uses as the origin for Box1 and the first leg group.
        SetChildPositonRelativeToParent(datumPoint, datumPosition)
    End Sub


    ''' <summary>
    ''' Returns the arctangent in radians, always between -PI/2 and PI/2. For example, ArcTan(1)
    ''' gives PI/4 ≈ 0.7854.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region

#Region "Weight and CG"
    ''' <summary>
    ''' This is the ICustomWeightCG member that EvaluateAssembly calls last. Its body is empty, so
    ''' the call currently changes nothing.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub
#End Region

End Class
