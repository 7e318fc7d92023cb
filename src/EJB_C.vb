' Builds the solid geometry and datum point of a parametric equipment symbol from its input
' dimensions: a stepped enclosure, four bolt-hole blocks with side strips, and a mounting plate
' with a cut-out strip. ConstructOutputs draws each solid as a closed rectangle in a local YZ
' plane, or as a trapezoid, and extrudes it. It places each solid with a matrix from
' GetTransformationMatrix, multiplied with a base matrix shared by that solid's group, and stores
' it in the SimplePhysical aspect under a fixed name. Every solid except EnclosurePrism1 is
' guarded, so a non-positive governing dimension omits that output. EvaluateAssembly runs
' separately: it creates or repositions DatumPoint1 unless the user deleted or controls it, then
' calls an empty weight and CG hook.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The set of outputs written by ConstructOutputs depends on the inputs, because each guarded solid
''' may be skipped; these class attributes are read by the symbol framework, not by code in this
''' class.
''' </summary>
<CacheOption(Ingr.SP3D.Common.Middle.CacheOptionType.NonCached)>
<VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class EJB_C
    Inherits EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

    ''' <summary>
    ''' Assigned from the occurrence at the start of every EvaluateAssembly call and not set
    ''' anywhere in ConstructOutputs, so it holds Nothing until the first evaluation has run.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment


#Region "Inputs"

#Region "Standard Inputs"

    ''' <summary>
    ''' Input CatalogPart.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As Ingr.SP3D.Common.Middle.InputCatalogPart

#End Region

#Region "Miscellaneous Inputs"


    ''' <summary>
    ''' Dimension along Piping_Correction_Vector direction.
    ''' </summary>
    <InputDouble(2, "DimAA", "AA", 0.33099375)>
    Public DimAA As InputDouble

    ''' <summary>
    ''' Equipment length.
    ''' </summary>
    <InputDouble(3, "DimBB", "BB", 0.38179375)>
    Public DimBB As InputDouble

    ''' <summary>
    ''' Diameter of Bolt Holes.
    ''' </summary>
    <InputDouble(4, "DimBoltDia", "Bolt Mtg. hole", 0.0142875)>
    Public DimBoltDia As InputDouble

    ''' <summary>
    ''' Mount Plate Dimension.
    ''' </summary>
    <InputDouble(5, "DimL", "Mount Plate Length", 0.1778)>
    Public DimL As InputDouble

    ''' <summary>
    ''' Cut Plate Dimension.
    ''' </summary>
    <InputDouble(6, "DimL1", "Cut Plate Length", 0.130175)>
    Public DimL1 As InputDouble

    ''' <summary>
    ''' Mount Plate Dimension.
    ''' </summary>
    <InputDouble(7, "DimThk", "Mount Plate Thk", 0.003175)>
    Public DimThk As InputDouble

    ''' <summary>
    ''' Mount Plate Dimension.
    ''' </summary>
    <InputDouble(8, "DimW", "Mount Plate Width", 0.2286)>
    Public DimW As InputDouble

    ''' <summary>
    ''' Cut Plate Dimension.
    ''' </summary>
    <InputDouble(9, "DimW1", "Cut Plate Width", 0.034925)>
    Public DimW1 As InputDouble

    ''' <summary>
    ''' Distance between Bolt Holes.
    ''' </summary>
    <InputDouble(10, "DimWW", "WW", 0.31115)>
    Public DimWW As InputDouble

    ''' <summary>
    ''' Equipment width.
    ''' </summary>
    <InputDouble(11, "DimXX", "XX", 0.2174875)>
    Public DimXX As InputDouble

    ''' <summary>
    ''' Distance between Mounting Plate and Bolt Holes.
    ''' </summary>
    <InputDouble(12, "DimYY", "YY", 0.1397)>
    Public DimYY As InputDouble

    ''' <summary>
    ''' Box Dimension.
    ''' </summary>
    <InputDouble(13, "DimZZ", "ZZ", 0.28575)>
    Public DimZZ As InputDouble

#End Region

#End Region

#Region "Outputs"

#Region "Custom Assembly Outputs"


    ''' <summary>
    ''' This datum point represents the equipment datum point location.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.DoNotPublishChangeToDatabase)>
    Public DatumPoint1 As AssemblyOutput

#End Region

#Region "Aspects"

    ''' <summary>
    ''' Simple Physical Aspect.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

#End Region

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Flat snapshot of a PipePortDef: the constructor copies each property once into numbers and
    ''' strings, so later changes to the definition do not show up in an instance.
    ''' </summary>
    Private Class PipingPort
        ''' <summary>
        ''' Enumerated codes from the port definition are kept as Long values exactly as read, with
        ''' no range checking.
        ''' </summary>
        Public EndPractice As Long
        Public EndPreparation As Long
        Public EndStandard As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        ''' <summary>
        ''' Holds the projection only when TerminationClass is 5 and 0 otherwise;
        ''' FlangeProjectionOrSocketOffset keeps the raw value in every case.
        ''' </summary>
        Public FlangeProjection As Double
        Public FlangeProjectionOrSocketOffset As Double
        Public FlowDirection As Long
        Public ID As String
        Public LinerThicknessAtFaceOfFlange As Double
        Public LinerThicknessAtInsideDiameter As Double
        ''' <summary>
        ''' Only the numeric size of the nominal diameter; the matching unit text is kept separately
        ''' in NPDUnitType.
        ''' </summary>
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
        ''' <summary>
        ''' Like FlangeProjection, this is filled only for TerminationClass 5 and stays 0 otherwise,
        ''' while SeatingOrGrooveOrSocketDepth always carries the raw value.
        ''' </summary>
        Public SeatingDepth As Double
        Public SeatingOrGrooveOrSocketDepth As Double
        Public TerminationClass As Long
        Public TerminationSubClass As Long
        Public WallThicknessOrGrooveSetback As Double


        ''' <summary>
        ''' Needs a non-null definition, since every field is read from it in one pass; the only
        ''' branch is the TerminationClass test.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Class 5 is the one case that keeps the projection and seating depth. Any other class
            ' leaves both at 0, so code reading them sees no offset even though the combined
            ' fields still hold the definition's values.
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
            ' NPD is a measure object on the definition; it is split here into its size as a
            ' number and its units as a string.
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

    ''' <summary>
    ''' Helper function for transformation Matrix.
    ''' </summary>
    ''' <param name="translation">Vector for translation</param>
    ''' <param name="eulerAngles">Vector for euler angles</param>
    ''' <return>Transformation matrix</return>
    Private Function GetTransformationMatrix(ByVal translation As Ingr.SP3D.Common.Middle.Vector, ByVal eulerAngles As Ingr.SP3D.Common.Middle.Vector) As Object
        ' Calculate quaternion first
        Dim tHalf As Double = System.Math.Sin(eulerAngles.Y / 2.0)
        ' Each Euler angle is halved and its sine and cosine taken: Y feeds tHalf and pHalf, Z
        ' feeds wHalf and sHalf, X feeds xHalf and yHalf. The products below merge them into one
        ' unit quaternion (x, y, z, w). For a zero angle vector every sine is 0 and every cosine
        ' 1, which gives (0, 0, 0, 1) and an identity rotation.
        Dim pHalf As Double = System.Math.Cos(eulerAngles.Y / 2.0)
        Dim wHalf As Double = System.Math.Sin(eulerAngles.Z / 2.0)
        Dim sHalf As Double = System.Math.Cos(eulerAngles.Z / 2.0)
        Dim xHalf As Double = System.Math.Sin(eulerAngles.X / 2.0)
        Dim yHalf As Double = System.Math.Cos(eulerAngles.X / 2.0)

        ' pws and tw are shared sub-products reused by x and w. Worked case for rotVec (0, π, 0),
        ' used throughout ConstructOutputs: tHalf 1, pHalf 0, wHalf 0, sHalf 1, xHalf 0, yHalf 1,
        ' so x 0, y 1, z 0, w 0.
        Dim pws As Double = pHalf * sHalf
        Dim tw As Double = tHalf * wHalf
        Dim x As Double = xHalf * pws - yHalf * tw
        Dim y As Double = yHalf * tHalf * sHalf + xHalf * pHalf * wHalf
        Dim z As Double = yHalf * pHalf * wHalf - xHalf * tHalf * sHalf
        Dim w As Double = yHalf * pws + xHalf * tw

        ' Convert quaternion to a matrix object
        Dim outputMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

        ' Quaternion-to-rotation formulas fill indices 0–2, 4–6 and 8–10. For the (0, 1, 0, 0)
        ' quaternion above, index 0 is −1, index 5 is 1, index 10 is −1 and every off-diagonal
        ' term is 0: a half turn about Y that negates X and Z. For (0, π/2, 0) the quaternion is
        ' (0, 0.7071, 0, 0.7071). That gives 0 at indices 0 and 10, 1 at index 5, −1 at index 2
        ' and 1 at index 8, so X and Z trade places with one sign change.
        outputMatrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        outputMatrix.SetIndexValue(1, 2.0 * x * y + 2.0 * w * z)
        outputMatrix.SetIndexValue(2, 2.0 * x * z - 2.0 * w * y)
        ' Indices 3, 7 and 11 stay zero and index 15 is one, so the result is a rotation plus
        ' translation with no scaling or perspective part.
        outputMatrix.SetIndexValue(3, 0.0)
        outputMatrix.SetIndexValue(4, 2.0 * x * y - 2.0 * w * z)
        outputMatrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        outputMatrix.SetIndexValue(6, 2.0 * y * z + 2.0 * w * x)
        outputMatrix.SetIndexValue(7, 0.0)
        outputMatrix.SetIndexValue(8, 2.0 * x * z + 2.0 * w * y)
        outputMatrix.SetIndexValue(9, 2.0 * y * z - 2.0 * w * x)
        outputMatrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        outputMatrix.SetIndexValue(11, 0.0)

        ' Translation
        outputMatrix.SetIndexValue(12, translation.X)
        ' The translation is written unrotated into indices 12–14, so the local origin of any
        ' geometry transformed by this matrix lands exactly on the translation vector.
        outputMatrix.SetIndexValue(13, translation.Y)
        outputMatrix.SetIndexValue(14, translation.Z)
        outputMatrix.SetIndexValue(15, 1.0)

        ' The declared return type is Object; callers assign it straight to Matrix4X4 variables
        ' and multiply it, relying on it being the Matrix4X4 built above.
        Return outputMatrix
    End Function

    ''' <summary>
    ''' Builds every solid in one pass. The solids are independent, so a skipped guard never affects
    ''' later ones. The shared transVec, rotVec and m_oGeom3d variables are overwritten for each
    ''' element, so each element must set them afresh before use.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        Try
            ' One helper instance serves the whole method; it creates only the trapezoid, and its
            ' active matrix is reset before each element.
            Dim symbolGeometryHelper As Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            symbolGeometryHelper = New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper

            ' Each BefMir matrix holds a group's base placement, and each AftMir matrix holds that
            ' base multiplied by one element's own placement; matEncBoxBefMirScWe is the base
            ' shared by all four enclosure pieces.
            Dim matEncBoxBefMir As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim matEncBoxBefMirScWe As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim matEncBoxAftMir As Ingr.SP3D.Common.Middle.Matrix4X4

            Dim matM1BoxBefMir As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim matM1BoxAftMir As Ingr.SP3D.Common.Middle.Matrix4X4

            Dim matM2BoxBefMir As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim matM2BoxAftMir As Ingr.SP3D.Common.Middle.Matrix4X4

            Dim matM3BoxBefMir As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim matM3BoxAftMir As Ingr.SP3D.Common.Middle.Matrix4X4

            Dim matM4BoxBefMir As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim matM4BoxAftMir As Ingr.SP3D.Common.Middle.Matrix4X4

            Dim matPlatBox1BefMir As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim matPlatBox1AftMir As Ingr.SP3D.Common.Middle.Matrix4X4

            ' Reused for every element; each block overwrites both vectors before calling
            ' GetTransformationMatrix, so no value carries over between elements.
            Dim transVec, rotVec As Ingr.SP3D.Common.Middle.Vector
            Dim m_oGeom3d As Ingr.SP3D.Common.Middle.Geometry3d

            'Initialize
            transVec = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value, 0, 0)
            rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            ' Enclosure base: a pure shift of DimThk along −X with no rotation (−0.003175 with the
            ' default). It is multiplied into every enclosure matrix below, offsetting each
            ' enclosure piece by the plate thickness along X.
            matEncBoxBefMirScWe = GetTransformationMatrix(transVec, rotVec)

            'Enclosure Box Flag
            If (DimXX.Value * 0.1) > 0 Then
                ' The guard DimXX·0.1 > 0 amounts to DimXX > 0. The half turn about Y sends the +X
                ' extrusion toward −X, so in its own frame this slab spans −0.8·DimXX to
                ' −0.9·DimXX, about −0.174 to −0.196 with the default DimXX of 0.2174875.
                transVec = New Ingr.SP3D.Common.Middle.Vector(-DimXX.Value * 0.8, 0, 0)
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)

                matEncBoxBefMir = GetTransformationMatrix(transVec, rotVec)
                ' The base is the left operand. Matrix products do not commute, so swapping the
                ' operands changes how the DimThk shift combines with the half turn.
                matEncBoxBefMir = matEncBoxBefMirScWe * matEncBoxBefMir

                ' The helper's active matrix is set to a new Matrix4X4 before each element. The
                ' projections here are placed only by the Transform call that follows.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                ' Five points with the last equal to the first close the rectangle: DimBB wide
                ' along Y and DimAA tall along Z, centred on the local origin in the X = 0 plane.
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (-0.5 * DimBB.Value), -0.5 * DimAA.Value, False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (0.5 * DimBB.Value), -0.5 * DimAA.Value, False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (0.5 * DimBB.Value), 0.5 * DimAA.Value, False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (-0.5 * DimBB.Value), 0.5 * DimAA.Value, False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (-0.5 * DimBB.Value), -0.5 * DimAA.Value, False))

                ' Extruded along +X by DimXX·0.1 in local coordinates; nothing moves the solid
                ' until Transform applies the combined matrix.
                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimXX.Value * 0.1), True)
                m_oGeom3d.Transform(matEncBoxBefMir)
                ' Each output name is assigned exactly once in this method, so a skipped guard
                ' leaves that name without a solid rather than with stale geometry from another
                ' block.
                SimplePhysical.Outputs("EnclosureBox1") = m_oGeom3d
            End If

            'Enclosure Box Flag
            If (DimXX.Value * 0.65) > 0 Then
                ' Main enclosure body: the profile is 80 percent of DimBB and DimAA, extruded
                ' 0.65·DimXX. After the half turn it spans −0.05·DimXX to −0.70·DimXX (about
                ' −0.011 to −0.152 with defaults) and ends where EnclosureBox3 begins.
                transVec = New Ingr.SP3D.Common.Middle.Vector(-DimXX.Value * 0.05, 0, 0)
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)

                matEncBoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matEncBoxAftMir = matEncBoxBefMirScWe * matEncBoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                ' Scaling both profile sides by 0.8 keeps the rectangle centred, so this body sits
                ' inside the outline of the full-size slabs on either side of it.
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.8), -0.5 * (DimAA.Value * 0.8), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.8), -0.5 * (DimAA.Value * 0.8), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.8), 0.5 * (DimAA.Value * 0.8), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.8), 0.5 * (DimAA.Value * 0.8), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.8), -0.5 * (DimAA.Value * 0.8), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimXX.Value * 0.65), True)
                m_oGeom3d.Transform(matEncBoxAftMir)
                SimplePhysical.Outputs("EnclosureBox2") = m_oGeom3d
            End If

            'Enclosure Box Flag
            If (DimXX.Value * 0.1) > 0 Then
                ' A slab 0.1·DimXX thick from −0.70·DimXX to −0.80·DimXX, between EnclosureBox2
                ' and EnclosureBox1. It has the full DimBB width but only 97.5 percent of DimAA.
                transVec = New Ingr.SP3D.Common.Middle.Vector(-DimXX.Value * 0.7, 0, 0)
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)

                matEncBoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matEncBoxAftMir = matEncBoxBefMirScWe * matEncBoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * DimBB.Value, -0.5 * (DimAA.Value * 0.975), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * DimBB.Value, -0.5 * (DimAA.Value * 0.975), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * DimBB.Value, 0.5 * (DimAA.Value * 0.975), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * DimBB.Value, 0.5 * (DimAA.Value * 0.975), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * DimBB.Value, -0.5 * (DimAA.Value * 0.975), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimXX.Value * 0.1), True)
                m_oGeom3d.Transform(matEncBoxAftMir)
                SimplePhysical.Outputs("EnclosureBox3") = m_oGeom3d
            End If

            ' The prism has no guard and is built whatever DimXX holds. Its translation DimXX·0.1
            ' − DimXX equals −0.9·DimXX, which continues the stack past EnclosureBox1.
            ' matEncBoxBefMir is reused and overwritten here.
            transVec = New Ingr.SP3D.Common.Middle.Vector(DimXX.Value * 0.1 - DimXX.Value, 0, 0)
            rotVec = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)

            matEncBoxBefMir = GetTransformationMatrix(transVec, rotVec)
            matEncBoxBefMir = matEncBoxBefMirScWe * matEncBoxBefMir

            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            'Enclosure Prism
            m_oGeom3d = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimBB.Value * 0.8, DimAA.Value * 0.85, DimBB.Value * 0.75, DimAA.Value * 0.8, DimXX.Value * 0.1, True)
            ' matPrsm is a fixed axis permutation: each row and each column holds exactly one 1,
            ' so it reorders X, Y and Z without scaling. It is combined with the placement as
            ' matEncBoxBefMir * matPrsm before Transform.
            Dim matPrsm As New Ingr.SP3D.Common.Middle.Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)
            m_oGeom3d.Transform(matEncBoxBefMir * matPrsm)
            SimplePhysical.Outputs("EnclosurePrism1") = m_oGeom3d

            'M1 Box Front Bolt
            transVec = New Ingr.SP3D.Common.Middle.Vector(-0.5 * DimXX.Value * 0.1 - DimThk.Value, -0.5 * DimYY.Value, 0)
            ' Base for the first bolt group: an X shift of −(0.05·DimXX + DimThk) and a Y shift of
            ' −0.5·DimYY, with no rotation. With defaults that is X ≈ −0.0109 − 0.0032 = −0.0140
            ' and Y = −0.06985. M2 uses +0.5·DimYY, and M3 and M4 repeat M1 and M2 with a half
            ' turn about Y.
            rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)

            ' Stays fixed for the three M1 pieces; each piece's matrix is this base times that
            ' piece's own offset.
            matM1BoxBefMir = GetTransformationMatrix(transVec, rotVec)

            'Bolt hole box
            If (DimAA.Value * 0.15) > 0 Then
                ' The Z expression reduces to DimZZ − DimWW/2, since it is ZZ/2 + d − 2d with d =
                ' WW/2 − ZZ/2. With defaults that is 0.28575 − 0.155575 = 0.130175. The guard
                ' DimAA·0.15 > 0 amounts to DimAA > 0.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0) - (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2)
                ' A quarter turn about Y makes the local +X extrusion run along the Z axis instead
                ' of X.
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM1BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM1BoxAftMir = matM1BoxBefMir * matM1BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                ' Footprint of 0.1·DimBB by 0.1·DimXX (about 0.0382 by 0.0217 with defaults),
                ' extruded 0.15·DimAA (about 0.0496).
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimAA.Value * 0.15), True)
                m_oGeom3d.Transform(matM1BoxAftMir)
                SimplePhysical.Outputs("M1Box1") = m_oGeom3d
            End If

            'Adding the plate.. Front Bolt...
            If ((DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2) > 0 Then
                ' The strip guard amounts to DimWW − DimZZ > 0 (0.0254 with defaults); when DimZZ
                ' is equal to or larger than DimWW, both strips of the group are skipped. The Z
                ' offset reduces to DimWW/2 (0.155575). The Y centre (0.1·BB/3)/2 − (0.1·BB)/2
                ' reduces to −0.1·DimBB/3, about −0.0127.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, (DimBB.Value * 0.1 / 3.0) / 2.0 - (DimBB.Value * 0.1) / 2.0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0))
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM1BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM1BoxAftMir = matM1BoxBefMir * matM1BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                ' The strip is one third of the bolt block's Y width with the same 0.1·DimXX
                ' depth. Centred at −0.1·BB/3, it runs from −0.05·BB to −0.1·BB/6, flush with one
                ' outer edge of the block footprint, so the two strips leave the middle third
                ' open.
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1) / 3.0), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1) / 3.0, -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1) / 3.0, 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1) / 3.0), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1) / 3.0), -0.5 * (DimXX.Value * 0.1), False))

                ' The extrusion length is DimWW − DimZZ, the same value the guard tests, so any
                ' strip that is built always has a positive length.
                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2, True)
                m_oGeom3d.Transform(matM1BoxAftMir)
                SimplePhysical.Outputs("M1Box2") = m_oGeom3d
            End If

            'Adding the plate.. Front Bolt...
            If ((DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2) > 0 Then
                ' Counterpart of M1Box2 with the Y centre negated: +0.1·DimBB/3 (about +0.0127),
                ' flush with the opposite edge of the block footprint.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, -(DimBB.Value * 0.1 / 3.0) / 2.0 + (DimBB.Value * 0.1) / 2.0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0))
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM1BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM1BoxAftMir = matM1BoxBefMir * matM1BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2, True)
                m_oGeom3d.Transform(matM1BoxAftMir)
                SimplePhysical.Outputs("M1Box3") = m_oGeom3d
            End If

            'Back Bolt...
            transVec = New Ingr.SP3D.Common.Middle.Vector(-0.5 * DimXX.Value * 0.1 - DimThk.Value, 0.5 * DimYY.Value, 0)
            ' Second bolt group: the same X offset as M1 but +0.5·DimYY. Because this base is a
            ' pure translation and the pieces only rotate about Y, every M2 piece equals its M1
            ' counterpart shifted by DimYY along Y.
            rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)

            matM2BoxBefMir = GetTransformationMatrix(transVec, rotVec)

            'Bolt hole box
            If (DimAA.Value * 0.15) > 0 Then
                ' Same DimZZ − DimWW/2 offset, quarter turn and DimAA > 0 guard as M1Box1; only
                ' the base matrix differs.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0) - (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2)
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM2BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM2BoxAftMir = matM2BoxBefMir * matM2BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimAA.Value * 0.15), True)
                m_oGeom3d.Transform(matM2BoxAftMir)
                SimplePhysical.Outputs("M2Box1") = m_oGeom3d
            End If

            'Adding the plate..Back bolt...
            If ((DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2) > 0 Then
                ' Offsets and sizes match M1Box2 exactly; only matM2BoxBefMir changes where the
                ' strip ends up.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, (DimBB.Value * 0.1 / 3.0) / 2.0 - (DimBB.Value * 0.1) / 2.0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0))
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM2BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM2BoxAftMir = matM2BoxBefMir * matM2BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2, True)
                m_oGeom3d.Transform(matM2BoxAftMir)
                SimplePhysical.Outputs("M2Box2") = m_oGeom3d
            End If

            'Adding the plate.. Back bolt...
            If ((DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2) > 0 Then
                ' Matches M1Box3, with the Y centre at +0.1·DimBB/3 relative to the M2 base.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, -(DimBB.Value * 0.1 / 3.0) / 2.0 + (DimBB.Value * 0.1) / 2.0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0))
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM2BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM2BoxAftMir = matM2BoxBefMir * matM2BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2, True)
                m_oGeom3d.Transform(matM2BoxAftMir)
                SimplePhysical.Outputs("M2Box3") = m_oGeom3d
            End If

            'Front Bolt MR1
            transVec = New Ingr.SP3D.Common.Middle.Vector(-0.5 * DimXX.Value * 0.1 - DimThk.Value, -0.5 * DimYY.Value, 0)
            ' M3 base: the same translation as M1 plus a half turn about Y, which negates X and Z
            ' and leaves Y unchanged. Every M3 piece inherits that turn through matM3BoxBefMir *
            ' matM3BoxAftMir.
            rotVec = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)

            matM3BoxBefMir = GetTransformationMatrix(transVec, rotVec)

            'Bolt hole box
            If (DimAA.Value * 0.15) > 0 Then
                ' Same formulas as M1Box1: the Z offset DimZZ − DimWW/2 and the quarter turn, now
                ' combined with the turned base.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0) - (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2)
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM3BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM3BoxAftMir = matM3BoxBefMir * matM3BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimAA.Value * 0.15), True)
                m_oGeom3d.Transform(matM3BoxAftMir)
                SimplePhysical.Outputs("M3Box1") = m_oGeom3d
            End If

            'Adding the plate.. Front Bolt MR1
            If ((DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2) > 0 Then
                ' Same strip offset and size as M1Box2; the WW − ZZ guard again controls both
                ' strips of this group together.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, (DimBB.Value * 0.1 / 3.0) / 2.0 - (DimBB.Value * 0.1) / 2.0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0))
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM3BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM3BoxAftMir = matM3BoxBefMir * matM3BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2, True)
                m_oGeom3d.Transform(matM3BoxAftMir)
                SimplePhysical.Outputs("M3Box2") = m_oGeom3d
            End If

            'Adding the plate.. Front Bolt MR1
            If ((DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2) > 0 Then
                ' Counterpart of M3Box2 on the opposite Y edge of the block footprint.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, -(DimBB.Value * 0.1 / 3.0) / 2.0 + (DimBB.Value * 0.1) / 2.0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0))
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM3BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM3BoxAftMir = matM3BoxBefMir * matM3BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2, True)
                m_oGeom3d.Transform(matM3BoxAftMir)
                SimplePhysical.Outputs("M3Box3") = m_oGeom3d
            End If

            'Front Bolt MR2
            transVec = New Ingr.SP3D.Common.Middle.Vector(-0.5 * DimXX.Value * 0.1 - DimThk.Value, 0.5 * DimYY.Value, 0)
            ' M4 combines M2's +0.5·DimYY shift with M3's half turn. The four bases together cover
            ' both Y positions ±DimYY/2, each with and without the turn.
            rotVec = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)

            matM4BoxBefMir = GetTransformationMatrix(transVec, rotVec)

            'Bolt hole box
            If (DimAA.Value * 0.15) > 0 Then
                ' Same offset, turn and guard as the other bolt-block boxes; only matM4BoxBefMir
                ' differs.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0) - (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2)
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM4BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM4BoxAftMir = matM4BoxBefMir * matM4BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * (DimBB.Value * 0.1), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimAA.Value * 0.15), True)
                m_oGeom3d.Transform(matM4BoxAftMir)
                SimplePhysical.Outputs("M4Box1") = m_oGeom3d
            End If

            'Adding the plate.. Front Bolt MR2
            If ((DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2) > 0 Then
                ' Same strip formulas as M1Box2 under the M4 base.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, (DimBB.Value * 0.1 / 3.0) / 2.0 - (DimBB.Value * 0.1) / 2.0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0))
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM4BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM4BoxAftMir = matM4BoxBefMir * matM4BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2, True)
                m_oGeom3d.Transform(matM4BoxAftMir)
                SimplePhysical.Outputs("M4Box2") = m_oGeom3d
            End If

            'Adding the plate.. Front Bolt MR2
            If ((DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2) > 0 Then
                ' Last strip of the four groups, on the +Y edge of the M4 block footprint.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, -(DimBB.Value * 0.1 / 3.0) / 2.0 + (DimBB.Value * 0.1) / 2.0, DimZZ.Value * 0.5 + (DimWW.Value / 2.0 - DimZZ.Value / 2.0))
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * Math.PI, 0)

                matM4BoxAftMir = GetTransformationMatrix(transVec, rotVec)
                matM4BoxAftMir = matM4BoxBefMir * matM4BoxAftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), -0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.5 * (DimBB.Value * 0.1 / 3.0), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), 0.5 * (DimXX.Value * 0.1), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -0.5 * ((DimBB.Value * 0.1 / 3.0)), -0.5 * (DimXX.Value * 0.1), False))

                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), (DimWW.Value / 2.0 - DimZZ.Value / 2.0) * 2, True)
                m_oGeom3d.Transform(matM4BoxAftMir)
                SimplePhysical.Outputs("M4Box3") = m_oGeom3d
            End If

            'Mounting plates
            transVec = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rotVec = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            ' Zero translation and zero rotation give the identity through the quaternion
            ' formulas, so the plate pieces are placed only by their own matrices.
            matPlatBox1BefMir = GetTransformationMatrix(transVec, rotVec)

            ' The plate guard is DimThk > 0, which is the extrusion length; each of the three
            ' plate pieces tests it separately.
            If (DimThk.Value > 0) Then
                ' Main plate: DimW − DimW1 wide and DimL long, centred at Y = DimW1/2, so it spans
                ' Y from DimW1 − DimW/2 to DimW/2 (−0.079375 to 0.1143 with defaults). The half
                ' turn about Y sends the DimThk extrusion toward −X, giving X from 0 to −DimThk.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, DimW1.Value * 0.5, 0)
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)

                matPlatBox1AftMir = GetTransformationMatrix(transVec, rotVec)
                matPlatBox1AftMir = matPlatBox1BefMir * matPlatBox1AftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()

                ' The half turn negates the profile's Z, but the rectangle is symmetric about Z =
                ' 0, so the outline is unchanged; only the extrusion direction flips.
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.5 * (DimW.Value - DimW1.Value), -0.5 * DimL.Value, False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.5 * (DimW.Value - DimW1.Value), -0.5 * DimL.Value, False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.5 * (DimW.Value - DimW1.Value), 0.5 * DimL.Value, False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.5 * (DimW.Value - DimW1.Value), 0.5 * DimL.Value, False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.5 * (DimW.Value - DimW1.Value), -0.5 * DimL.Value, False))
                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), DimThk.Value, True)
                m_oGeom3d.Transform(matPlatBox1AftMir)
                SimplePhysical.Outputs("PlateBox1") = m_oGeom3d
            End If


            If (DimThk.Value > 0) Then
                ' First end piece of the narrow strip: DimW1 wide, centred at Y = (DimW1 −
                ' DimW)/2, so it spans −DimW/2 to DimW1 − DimW/2 and meets PlateBox1's edge. Its Z
                ' centre is DimL/2 − (DimL − DimL1)/4, which is 0.0889 − 0.0119 ≈ 0.0770 with
                ' defaults.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * DimW1.Value - 0.5 * DimW.Value, -(DimL.Value - DimL1.Value) * 0.25 + 0.5 * DimL.Value)
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)

                matPlatBox1AftMir = GetTransformationMatrix(transVec, rotVec)
                matPlatBox1AftMir = matPlatBox1BefMir * matPlatBox1AftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()

                ' The Z length is (DimL − DimL1)/2 (about 0.0238), so the piece runs from DimL1/2
                ' to DimL/2 and leaves the middle DimL1 of the strip open. The guard tests only
                ' DimThk, so DimL1 is not compared with DimL.
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.5 * DimW1.Value, -0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.5 * DimW1.Value, -0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.5 * DimW1.Value, 0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.5 * DimW1.Value, 0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.5 * DimW1.Value, -0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), DimThk.Value, True)
                m_oGeom3d.Transform(matPlatBox1AftMir)
                SimplePhysical.Outputs("PlateBox2") = m_oGeom3d
            End If

            If (DimThk.Value > 0) Then
                ' Second end piece, mirrored in Z: centred at −(DimL/2 − (DimL − DimL1)/4), it
                ' spans −DimL/2 to −DimL1/2. Together with PlateBox1 and PlateBox2 it covers the
                ' full DimW by DimL outline except the cut-out.
                transVec = New Ingr.SP3D.Common.Middle.Vector(0, 0.5 * DimW1.Value - 0.5 * DimW.Value, (DimL.Value - DimL1.Value) * 0.25 - 0.5 * DimL.Value)
                rotVec = New Ingr.SP3D.Common.Middle.Vector(0, Math.PI, 0)

                matPlatBox1AftMir = GetTransformationMatrix(transVec, rotVec)
                matPlatBox1AftMir = matPlatBox1BefMir * matPlatBox1AftMir

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPoints As New Collection(Of Ingr.SP3D.Common.Middle.Position)()

                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.5 * DimW1.Value, -0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.5 * DimW1.Value, -0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, 0.5 * DimW1.Value, 0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.5 * DimW1.Value, 0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                oPoints.Add(New Ingr.SP3D.Common.Middle.Position(0, -0.5 * DimW1.Value, -0.5 * (0.5 * DimL.Value - 0.5 * DimL1.Value), False))
                m_oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPoints), New Ingr.SP3D.Common.Middle.Vector(1.0, 0, 0), DimThk.Value, True)
                m_oGeom3d.Transform(matPlatBox1AftMir)
                SimplePhysical.Outputs("PlateBox3") = m_oGeom3d
            End If

        Catch ex As Exception
            ' The bare Throw rethrows the caught exception with its original stack trace; outputs
            ' assigned before the failure are not removed here.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs apart from ConstructOutputs. It keeps the DatumPoint1 assembly output in step with the
    ''' occurrence and then runs the weight and CG hook.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try

            ' CType throws InvalidCastException when the occurrence is not an Equipment; the Catch
            ' rethrows it, so the datum point is then left untouched.
            _equipment = CType(Me.Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            'Get a handle to the DatumPoint1 aspect object defined by the part
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' A datum point the user deleted is never recreated. Otherwise a missing output is
                ' created and positioned, and an existing one is repositioned only while the user
                ' has not taken control of it.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    ' An output that the user controls keeps whatever position the user gave it,
                    ' because EvaluateDatumPoint1 is not called for it.
                    If Me.IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If

                'Assigning the Delete flag
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Runs on every evaluation, even when the datum branch is skipped. The ICustomWeightCG
            ' implementation below has an empty body, so this call changes nothing in the code
            ' shown.
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creation and re-evaluation share EvaluateDatumPoint1, so a new datum point gets the same
    ''' relative placement as one that is re-evaluated later.
    ''' </summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim originPosition As New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.0)

        ' Creates a shape named DatumPoint1 at the origin with an undefined axis direction; the
        ' aspect argument is the integer 256 cast to AspectID.
        Dim datumPoint As Ingr.SP3D.Equipment.Middle.GenericShape = Me.CreateDatumShape("DatumPoint1", CType(256, AspectID), AxisDirection.Undefined, originPosition, False)
        Dim parent As Ingr.SP3D.Common.Middle.BusinessObject = datumPoint

        Me.EvaluateDatumPoint1(parent)

        Return parent
    End Function


    ''' <summary>
    ''' Expects a GenericShape; DirectCast throws InvalidCastException for any other business
    ''' object. It places the shape at (0, 0, 0) relative to its parent, so repeated evaluation
    ''' keeps the datum point at the equipment origin.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim datumPoint As Ingr.SP3D.Equipment.Middle.GenericShape = DirectCast(businessObject, Ingr.SP3D.Equipment.Middle.GenericShape)

        Dim originPosition As New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.0)
        Me.SetChildPositonRelativeToParent(datumPoint, originPosition)
    End Sub

    ''' <summary>
    ''' Thin wrapper over Math.Atan that returns radians in the open range −π/2 to π/2; for example,
    ''' ArcTan(1) is π/4, about 0.7854.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function

#Region "ICustomWeightCG"
    ''' <summary>
    ''' Implements ICustomWeightCG with an empty body: it may be called by the framework and by
    ''' EvaluateAssembly, but it sets no weight or centre of gravity.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

End Class
