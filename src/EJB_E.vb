' Builds a parametric solid model from ten catalog dimensions: two rectangular blocks in a row, a
' thin rectangular plate, and four small blocks each paired with a cylinder. ConstructOutputs
' reads the InputDouble fields, places each solid by multiplying a parent-frame matrix with a
' local matrix from GetTransformationMatrix, and stores it under a fixed name in the
' SimplePhysical aspect. EvaluateAssembly runs on its own path: it casts the occurrence to
' Equipment, creates or re-places the DatumPoint1 reference shape at the origin unless the user
' deleted it or took over its behavior, then calls EvaluateWeightCG. The nested PipingPort class
' copies a pipe port definition into plain fields.
Option Explicit On
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The class derives from EquipmentAssemblyDefinition and implements ICustomWeightCG; these
''' attributes set its caching option, declare its output set as variable and stamp its symbol
''' version.
''' </summary>
<CacheOption(CacheOptionType.NonCached), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class EJB_E
    Inherits EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG


    'User Defined Class to store the Nozzle Input Properties
    Private Class PipingPort
        ''' <summary>
        ''' Each field mirrors the PipePortDef property of the same name, except FlangeProjection
        ''' and SeatingDepth, which the constructor fills only for one termination class and
        ''' otherwise sets to zero.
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
        ''' Takes a snapshot: every value is read once from the definition here, and the NPD object
        ''' is split into its numeric Size and its Units string.
        ''' </summary>
        Public Sub New(pipePortDef As PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only termination class 5 carries a flange projection and seating depth. For any
            ' other class both fields stay 0, while FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth still hold the raw definition values.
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
    ''' Set from Occurrence at the start of each EvaluateAssembly call. Because the cast is CType,
    ''' an occurrence that is not Equipment raises an exception there.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Input indices run from 1 to 11 with no gaps. The catalog part comes first, then the ten
    ''' dimensions, each given a name, a description and, as the last argument, a default value.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' The height of both large blocks scales with AA: the first uses AA in full and the second 0.9
    ''' × AA (1.52019 at the default 1.6891). AA × 0.15 is also the extrusion depth of the four
    ''' small blocks.
    ''' </summary>
    <InputDouble(2, "DimAA", "AA", 1.6891)> _
    Public DimAA As InputDouble

    <InputDouble(3, "DimBB", "BB", 0.7366)> _
    Public DimBB As InputDouble

    ''' <summary>
    ''' DimL and DimW give the plate outline in Z and Y, and DimThk gives its extrusion depth. At
    ''' the defaults the plate is 1.4224 by 0.4699 by 0.003175.
    ''' </summary>
    <InputDouble(4, "DimL", "Mount Plate Length", 1.4224)> _
    Public DimL As InputDouble

    <InputDouble(5, "DimThk", "Mount Plate Thk", 0.003175)> _
    Public DimThk As InputDouble

    <InputDouble(6, "DimW", "Mount Plate Width", 0.4699)> _
    Public DimW As InputDouble

    <InputDouble(7, "DimWW", "WW", 1.778)> _
    Public DimWW As InputDouble

    ''' <summary>
    ''' XX drives the large blocks along X (0.25 × XX and 0.65 × XX deep) and the small pieces (0.1
    ''' × XX). If XX is zero or negative, the large blocks, the cylinders and the X shift of two
    ''' side frames all drop out.
    ''' </summary>
    <InputDouble(8, "DimXX", "XX", 0.36195)> _
    Public DimXX As InputDouble

    <InputDouble(9, "DimYY", "YY", 0.381)> _
    Public DimYY As InputDouble

    <InputDouble(10, "DimZZ", "ZZ", 1.7272)> _
    Public DimZZ As InputDouble

    <InputDouble(11, "DimBoltDia", "Bolt Mtg. hole", 0.0381)> _
    Public DimBoltDia As InputDouble

    ''' <summary>
    ''' This is the only assembly output. EvaluateAssembly creates it on first evaluation and
    ''' re-places it on later evaluations.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE")>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs writes every solid into this aspect's Outputs collection by name. A solid
    ''' whose size test fails is simply not written.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Turns Euler angles (X, Y, Z in radians) into half-angle terms, combines them into a unit
    ''' quaternion with vector part a, b, c and scalar d, and writes the usual quaternion rotation
    ''' into entries 0–10, with the translation in entries 12–14 and 1 in entry 15.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)

        ' Despite the names, each cos variable holds a half-angle sine and each sin variable a
        ' cosine. The products below use them exactly as they stand. For zero angles this gives a
        ' = b = c = 0 and d = 1, so entries 0, 5 and 10 become 1 and the matrix is a pure
        ' translation.
        Dim cosalpha As Double = Math.Sin(eulerAngles.Y / 2)
        Dim sinalpha As Double = Math.Cos(eulerAngles.Y / 2)
        Dim cosbeta As Double = Math.Sin(eulerAngles.Z / 2)
        Dim sinbeta As Double = Math.Cos(eulerAngles.Z / 2)
        Dim cosgamma As Double = Math.Sin(eulerAngles.X / 2)
        Dim singamma As Double = Math.Cos(eulerAngles.X / 2)

        Dim P As Double = sinalpha * sinbeta
        Dim Q As Double = cosalpha * cosbeta
        ' Worked case, Y = π with X = Z = 0: cosalpha = 1, sinalpha ≈ 0, cosbeta = cosgamma = 0
        ' and sinbeta = singamma = 1. That gives P = Q = 0, a = c = d = 0 and b = 1, so entries 0
        ' and 10 become −1 and entry 5 becomes 1: a half-turn about Y that negates X and Z.
        Dim a As Double = cosgamma * P - singamma * Q
        Dim b As Double = singamma * cosalpha * sinbeta + cosgamma * sinalpha * cosbeta
        Dim c As Double = singamma * sinalpha * cosbeta - cosgamma * cosalpha * sinbeta
        Dim d As Double = singamma * P + cosgamma * Q
        Dim rotTransform As New Matrix4X4()

        ' With Y = π/2 instead, b = d = √2/2, so entry 0 = 0, entry 2 = −1, entry 8 = 1 and entry
        ' 10 = 0. This is the quarter-turn about Y that the small blocks use.
        rotTransform.SetIndexValue(0, d * d + a * a - b * b - c * c)
        rotTransform.SetIndexValue(1, 2 * a * b + 2 * d * c)
        rotTransform.SetIndexValue(2, 2 * a * c - 2 * d * b)
        rotTransform.SetIndexValue(3, 0)

        rotTransform.SetIndexValue(4, 2 * a * b - 2 * d * c)
        rotTransform.SetIndexValue(5, d * d - a * a + b * b - c * c)
        rotTransform.SetIndexValue(6, 2 * b * c + 2 * d * a)
        rotTransform.SetIndexValue(7, 0)

        rotTransform.SetIndexValue(8, 2 * a * c + 2 * d * b)
        rotTransform.SetIndexValue(9, 2 * b * c - 2 * d * a)
        rotTransform.SetIndexValue(10, d * d - a * a - b * b + c * c)
        rotTransform.SetIndexValue(11, 0)

        rotTransform.SetIndexValue(12, translation.X)
        rotTransform.SetIndexValue(13, translation.Y)
        rotTransform.SetIndexValue(14, translation.Z)
        rotTransform.SetIndexValue(15, 1)

        Return rotTransform

    End Function 'GetTransformationMatrix

    ''' <summary>
    ''' Each solid follows the same pattern. A local matrix is built from a translation and Euler
    ''' angles, multiplied with one of the shared parent frames, and applied to a profile extrusion
    ''' or cylinder. The solid is then stored in SimplePhysical. Every solid sits behind a
    ''' positive-size test.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim symbolGeometryHelper As SymbolGeometryHelper
            Dim translation As Vector
            Dim eulerAngles As Vector
            Dim controlPoint As ControlPoint
            Dim geom3dAsProjection As Geometry3d
            Dim BusinessObject As BusinessObject

            symbolGeometryHelper = New SymbolGeometryHelper()

            ' The six named matrices serve as parent frames shared by several solids. Bottommatrix
            ' is scratch space that is rebuilt for each solid before it is transformed.
            Dim Bottommatrix As New Matrix4X4
            Dim EnclosureMatrix As New Matrix4X4
            Dim MountMatrix As New Matrix4X4
            Dim LeftSide1Matrix As New Matrix4X4
            Dim RightSide1Matrix As New Matrix4X4
            Dim LeftSide2Matrix As New Matrix4X4
            Dim RightSide2Matrix As New Matrix4X4

            ' The plate (built further down) is half-turned about Y with no shift, so it fills X
            ' from −DimThk to 0 (−0.003175 to 0 at defaults). The enclosure and mount frames start
            ' at X = −DimThk.
            translation = New Vector(-DimThk.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            EnclosureMatrix = GetTransformationMatrix(translation, eulerAngles)

            ' The test is equivalent to DimXX > 0. With XX = 0.36195 the block is 0.0904875 deep,
            ' the local shift is −0.2714625 and the whole block is half-turned about Y.
            If DimXX.Value * 0.25 > 0 Then
                translation = New Vector(-DimXX.Value * 0.75, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                ' The parent frame goes on the left of the product, so every local placement is
                ' expressed inside it. Swapping the operands changes where the block ends up,
                ' because the half-turn does not commute with the −DimThk shift.
                Bottommatrix = EnclosureMatrix * Bottommatrix
                ' The helper's active matrix is reset to a freshly constructed Matrix4X4 before
                ' each piece. Each solid's placement therefore comes only from the explicit
                ' Transform call.
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                ' The profile is a closed rectangle in the local X = 0 plane, BB wide in Y and AA
                ' tall in Z, centered on the origin. The fifth point repeats the first to close
                ' the loop.
                Dim linestringPositions As New Collection(Of Position)
                linestringPositions.Add(New Position(0, -DimBB.Value / 2, -DimAA.Value / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value / 2, -DimAA.Value / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value / 2, DimAA.Value / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value / 2, DimAA.Value / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value / 2, -DimAA.Value / 2, False))
                ' The profile is extruded along local +X by a quarter of XX. The half-turn in
                ' Bottommatrix then points that extrusion toward −X.
                geom3dAsProjection = New Projection3d(New LineString3d(linestringPositions), New Vector(1, 0, 0), DimXX.Value * 0.25, True)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("EnclosureBox1") = geom3dAsProjection
            End If

            ' Offsets and depths of the two blocks are chained as fractions of XX: block 2 is
            ' shifted 0.1 and is 0.65 deep, reaching 0.75; block 1 is shifted 0.75 and is 0.25
            ' deep, reaching 1.0. At defaults, block 2 is 0.2352675 deep.
            If DimXX.Value * 0.65 > 0 Then
                translation = New Vector(-DimXX.Value * 0.1, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = EnclosureMatrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                Dim linestringPositions As New Collection(Of Position)
                linestringPositions.Add(New Position(0, -DimBB.Value / 2, -DimAA.Value * 0.9 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value / 2, -DimAA.Value * 0.9 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value / 2, DimAA.Value * 0.9 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value / 2, DimAA.Value * 0.9 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value / 2, -DimAA.Value * 0.9 / 2, False))
                geom3dAsProjection = New Projection3d(New LineString3d(linestringPositions), New Vector(1, 0, 0), DimXX.Value * 0.65, True)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("EnclosureBox2") = geom3dAsProjection
            End If

            ' The four side frames differ only in X, Y and rotation. Mount uses Y = −0.5 × YY and
            ' LeftSide1 uses +0.5 × YY (±0.1905 at defaults), both at X = −DimThk. RightSide1 and
            ' LeftSide2 add a further −0.1 × XX in X and a half-turn about Y.
            translation = New Vector(-DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountMatrix = GetTransformationMatrix(translation, eulerAngles)

            ' Each small block has a profile of 0.1 × BB by 0.1 × XX (0.07366 by 0.036195 at
            ' defaults) and is extruded 0.15 × AA (0.253365). It is quarter-turned about Y and
            ' lifted 0.5 × WW (0.889) in Z.
            If DimAA.Value * 0.15 > 0 Then
                ' The −0.05 × XX shift centers the 0.1 × XX-wide profile on the cylinder's length
                ' range.
                translation = New Vector(-DimXX.Value * 0.1 / 2, 0, DimWW.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = MountMatrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                Dim linestringPositions As New Collection(Of Position)
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value * 0.1 / 2, DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                geom3dAsProjection = New Projection3d(New LineString3d(linestringPositions), New Vector(1, 0, 0), DimAA.Value * 0.15, True)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("Mount1Box1") = geom3dAsProjection
            End If

            ' The cylinder has radius DimBoltDia / 2 (0.01905 at defaults) and length 0.1 × XX
            ' (0.036195). It is placed 0.5 × ZZ (0.8636) along Z and half-turned about Y inside
            ' the same parent frame as the block before it.
            If DimXX.Value * 0.1 > 0 Then
                translation = New Vector(0, 0, DimZZ.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = MountMatrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                ' The cylinder comes from the helper and is tied to OccurrenceConnection, whereas
                ' the blocks are built directly as Projection3d objects.
                geom3dAsProjection = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimXX.Value * 0.1)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("Mount1Cylinder1") = geom3dAsProjection
            End If

            translation = New Vector(-DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            LeftSide1Matrix = GetTransformationMatrix(translation, eulerAngles)

            ' This pair repeats the Mount1 block and cylinder with the same local matrices, placed
            ' in LeftSide1Matrix instead, so they land 0.5 × YY on the other side in Y.
            If DimAA.Value * 0.15 > 0 Then
                translation = New Vector(-DimXX.Value * 0.1 / 2, 0, DimWW.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = LeftSide1Matrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                Dim linestringPositions As New Collection(Of Position)
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value * 0.1 / 2, DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                geom3dAsProjection = New Projection3d(New LineString3d(linestringPositions), New Vector(1, 0, 0), DimAA.Value * 0.15, True)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("Mount2Box1") = geom3dAsProjection
            End If

            If DimXX.Value * 0.1 > 0 Then
                translation = New Vector(0, 0, DimZZ.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = LeftSide1Matrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                geom3dAsProjection = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimXX.Value * 0.1)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("Mount2Cylinder1") = geom3dAsProjection
            End If

            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            RightSide1Matrix = GetTransformationMatrix(translation, eulerAngles)

            ' Same block and cylinder again. The half-turn in RightSide1Matrix mirrors the local X
            ' and Z offsets relative to the first pair.
            If DimAA.Value * 0.15 > 0 Then
                translation = New Vector(-DimXX.Value * 0.1 / 2, 0, DimWW.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = RightSide1Matrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                Dim linestringPositions As New Collection(Of Position)
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value * 0.1 / 2, DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                geom3dAsProjection = New Projection3d(New LineString3d(linestringPositions), New Vector(1, 0, 0), DimAA.Value * 0.15, True)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("Mount3Box1") = geom3dAsProjection
            End If

            If DimXX.Value * 0.1 > 0 Then
                translation = New Vector(0, 0, DimZZ.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = RightSide1Matrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                geom3dAsProjection = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimXX.Value * 0.1)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("Mount3Cylinder1") = geom3dAsProjection
            End If

            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            LeftSide2Matrix = GetTransformationMatrix(translation, eulerAngles)

            ' The fourth pair combines the +0.5 × YY side with the half-turned frame, which
            ' completes the four Y and rotation combinations.
            If DimAA.Value * 0.15 > 0 Then
                translation = New Vector(-DimXX.Value * 0.1 / 2, 0, DimWW.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = LeftSide2Matrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                Dim linestringPositions As New Collection(Of Position)
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, DimBB.Value * 0.1 / 2, DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, DimXX.Value * 0.1 / 2, False))
                linestringPositions.Add(New Position(0, -DimBB.Value * 0.1 / 2, -DimXX.Value * 0.1 / 2, False))
                geom3dAsProjection = New Projection3d(New LineString3d(linestringPositions), New Vector(1, 0, 0), DimAA.Value * 0.15, True)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("Mount4Box1") = geom3dAsProjection
            End If

            If DimXX.Value * 0.1 > 0 Then
                translation = New Vector(0, 0, DimZZ.Value * 0.5)
                eulerAngles = New Vector(0, Math.PI, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = LeftSide2Matrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                geom3dAsProjection = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimXX.Value * 0.1)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("Mount4Cylinder1") = geom3dAsProjection
            End If

            ' With zero shift and zero angles this frame is a pure identity placement, so the
            ' plate is positioned only by its own half-turn.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RightSide2Matrix = GetTransformationMatrix(translation, eulerAngles)

            ' The plate is written only when its thickness is positive. Its W by L profile is
            ' extruded by DimThk and flipped toward −X.
            If DimThk.Value > 0 Then
                translation = New Vector(0, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                Bottommatrix = GetTransformationMatrix(translation, eulerAngles)
                Bottommatrix = RightSide2Matrix * Bottommatrix
                symbolGeometryHelper.SetActiveMatrix((New Matrix4X4))
                Dim linestringPositions As New Collection(Of Position)
                linestringPositions.Add(New Position(0, -DimW.Value / 2, -DimL.Value / 2, False))
                linestringPositions.Add(New Position(0, DimW.Value / 2, -DimL.Value / 2, False))
                linestringPositions.Add(New Position(0, DimW.Value / 2, DimL.Value / 2, False))
                linestringPositions.Add(New Position(0, -DimW.Value / 2, DimL.Value / 2, False))
                linestringPositions.Add(New Position(0, -DimW.Value / 2, -DimL.Value / 2, False))
                geom3dAsProjection = New Projection3d(New LineString3d(linestringPositions), New Vector(1, 0, 0), DimThk.Value, True)
                geom3dAsProjection.Transform(Bottommatrix)
                SimplePhysical.Outputs("PlateBox1") = geom3dAsProjection
            End If

            translation = New Vector(-DimThk.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            EnclosureMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            LeftSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            RightSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            LeftSide2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RightSide2Matrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(-DimThk.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            EnclosureMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            LeftSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            RightSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            LeftSide2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RightSide2Matrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(-DimThk.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            EnclosureMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            LeftSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            RightSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            LeftSide2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RightSide2Matrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(-DimThk.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            EnclosureMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            LeftSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            RightSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            LeftSide2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RightSide2Matrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(-DimThk.Value, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            EnclosureMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, 0, 0)
            LeftSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, -DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            RightSide1Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(-DimXX.Value * 0.1 - DimThk.Value, DimYY.Value * 0.5, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            LeftSide2Matrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            RightSide2Matrix = GetTransformationMatrix(translation, eulerAngles)

        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace, so the
            ' caller sees the failure exactly as it occurred.
            Throw
        End Try
    End Sub

    'Summary:
    '   This method is used to evaluate the aspects.
    'Remarks:
    '   Equivalent of Evaluate in Smart Occurrence.
    Public Overrides Sub EvaluateAssembly()
        Try
            ' The cast runs first, so a non-Equipment occurrence fails before the datum is
            ' touched.
            _equipment = CType(Occurrence, Equipment)

            ' A datum the user deleted is skipped entirely, so it is neither recreated nor
            ' updated.
            If Me.DatumPoint1.HasBeenDeletedByUser = False Then
                If Me.DatumPoint1.Output Is Nothing Then
                    'Create the custom feature when the output doesn't exist.
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                ElseIf MyBase.IsBehaviorControlledByUser(Me.DatumPoint1.Output) = False Then
                    'Evaluate the custom feature if it is not controlled by the user
                    EvaluateDatumPoint1(Me.DatumPoint1.Output)
                Else
                    'The behavior of the output is taken over by an external agent.
                    'The agent is responsible for the maintenance of the output.
                End If

                'Says to the user if it can or not delete the datum output independently.  
                Me.DatumPoint1.CanDeleteIndependently = MyBase.IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If

            ' This call runs on every evaluation, after the datum step, and passes the occurrence
            ' itself rather than the datum.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the shape in the ReferenceGeometry aspect on the primary axis at the origin, then
    ''' evaluates it once. A new datum therefore gets the same relative placement that later
    ''' evaluations would give it.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim pos As Position = New Position(0, 0, 0)
        Dim datum As GenericShape = MyBase.CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.Primary, pos, False)
        Dim businessObject As BusinessObject = datum
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Re-applies a zero offset relative to the parent on each evaluation, which keeps the datum at
    ''' the assembly's origin. The CType cast throws if the output is not a GenericShape.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
        Dim datum As GenericShape = CType(businessObject, GenericShape)
        Dim position As Position = New Position(0, 0, 0)

        MyBase.SetChildPositonRelativeToParent(datum, position)
    End Sub

    'Calculates ArcTan
    Private Function ArcTan(ByVal d As Double) As Double
        ' The result is in radians within (−π/2, π/2). For example, ArcTan(1) returns π/4, about
        ' 0.7854.
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Reached both from EvaluateAssembly and through the ICustomWeightCG interface. It receives
    ''' the occurrence as a BusinessObject.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
