' Builds the solid shapes of an equipment symbol from eleven size inputs and one rotation angle,
' and keeps one datum point on the assembly. ConstructOutputs places every solid the same way:
' GetTransformationMatrix gives a local placement, which is combined with one of three shared
' frames. oMatrix2 and oMatrix3 move down DimTBrDep and turn DimRotAngle about X; they carry the
' lower bracket and the stacked round body. oMatrix4 is the identity and carries the top bracket.
' EvaluateAssembly is a separate pass: it casts the occurrence, creates or repositions
' DatumPoint1, then calls the weight/CG hook. A nested PipingPort class copies a catalogue
' pipe-port definition into plain fields.
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' ConstructOutputs adds several outputs only when their size tests pass, so the set of named
''' outputs can differ from one occurrence to the next.
''' </summary>
<SymbolVersion("1.0.0.0"), CacheOption(CacheOptionType.Cacheable), VariableOutputs>
Public Class VMVLTrunnionL
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Set from the occurrence at the start of EvaluateAssembly; it holds Nothing until that has
    ''' run.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Flat copy of a PipePortDef's values, filled entirely by the constructor; the NPD value is
    ''' split into a numeric size and its unit text.
    ''' </summary>
    Private Class PipingPort
        Public EndPractice As Long
        Public EndPreparation As Long
        Public EndStandard As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        ''' <summary>
        ''' Unlike FlangeProjectionOrSocketOffset, this field holds the catalogue value only for
        ''' termination class 5 and 0 otherwise; SeatingDepth follows the same rule.
        ''' </summary>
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
        ''' Reads every field from pipePortDef, so a Nothing argument fails on the first access with
        ''' a NullReferenceException.
        ''' </summary>
        Public Sub New(pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            'Assign different attributes for different termination classes
            If (pipePortDef.TerminationClass = 5) Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                ' For every other termination class both values are forced to 0, even when the
                ' definition holds non-zero ones. The raw values still survive in
                ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth.
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' Only the numeric size is kept here; the unit text goes to NPDUnitType, so both
            ' fields are needed to read the size correctly.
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

#Region "Input Attributes"

    ''' <summary>
    ''' Input index 1 is the catalogue part; the size inputs take indices 2 through 12, and the last
    ''' number in each InputDouble attribute is its default.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Bracket span: the end pieces sit at ±DimBrL/2 along X, and straight lengths subtract 0.0127
    ''' (twice the 0.00635 bend offset) plus multiples of DimBrTh.
    ''' </summary>
    <InputDouble(2, "DimBrL", "Bracket Length", 0.3556)>
    Public DimBrL As InputDouble

    ''' <summary>
    ''' A value of zero or less suppresses Box1, both Cylinders, TBox1 and both TCylinders, but the
    ''' four bend solids are built regardless.
    ''' </summary>
    <InputDouble(3, "DimBrTh", "Bracket Thickness", 0.00635)>
    Public DimBrTh As InputDouble

    <InputDouble(4, "DimBrW", "Bracket Width", 0.0381)>
    Public DimBrW As InputDouble

    ''' <summary>
    ''' Drives the stacked body. Hat and HatLower each take a full DimHatDep, Lumenaire1 takes
    ''' DimHatDep/6 and the end dish DimHatDep/2. Each hinge and mount tab is DimHatDep/2 tall at
    ''' its base.
    ''' </summary>
    <InputDouble(5, "DimHatDep", "Hat Depth", 0.051562)>
    Public DimHatDep As InputDouble

    <InputDouble(6, "DimHatWid", "Hat Width", 0.300482)>
    Public DimHatWid As InputDouble

    ''' <summary>
    ''' Total height of the stacked body; the housing takes whatever remains after 2×DimHatDep +
    ''' DimHatDep/6 + DimHatDep/2.
    ''' </summary>
    <InputDouble(7, "DimHeadDep", "Head Depth", 0.248158)>
    Public DimHeadDep As InputDouble

    <InputDouble(8, "DimHeadDia", "Head Diameter", 0.27432)>
    Public DimHeadDia As InputDouble

    <InputDouble(9, "DimHousDia", "Housing Diameter", 0.381254)>
    Public DimHousDia As InputDouble

    ''' <summary>
    ''' Box1 and the Hat are both placed at z = −DimRotAxis in the lower bracket's frame; the legs
    ''' Box2 and Box3 take what is left of this drop after the bends.
    ''' </summary>
    <InputDouble(10, "DimRotAxis", "Bracket Rotation Axis", 0.0381)>
    Public DimRotAxis As InputDouble

    ''' <summary>
    ''' Depth from the symbol origin to the lower bracket's frame. oMatrix2 and oMatrix3 are moved
    ''' −DimTBrDep along Z, and TBox2/TBox3 end at exactly this depth.
    ''' </summary>
    <InputDouble(11, "DimTBrDep", "Top Bracket Depth", 0.127)>
    Public DimTBrDep As InputDouble

    ''' <summary>
    ''' Passed as the X Euler angle to GetTransformationMatrix, so it is in radians. It turns the
    ''' lower bracket and the body about the X axis through (0, 0, −DimTBrDep); the top bracket does
    ''' not turn with it.
    ''' </summary>
    <InputDouble(12, "DimRotAngle", "LED Rotation Angle", 0)>
    Public DimRotAngle As InputDouble

#End Region

#Region "Output Attributes"

    ''' <summary>
    ''' Created and kept up to date by EvaluateAssembly, not by ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Neutral)>
    Public DatumPoint1 As AssemblyOutput

#End Region

    ''' <summary>
    ''' ConstructOutputs fills this aspect's Outputs by name; each of the names it uses is written
    ''' at most once per run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Converts Euler angles in radians (X, Y, Z) into a unit quaternion and then into a 4×4
    ''' rotation-plus-translation matrix. The result is typed Object, and every caller assigns it to
    ''' a Matrix4X4 variable.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' The half-angle products match the quaternion for rotating first about X, then Y, then Z,
        ' all about fixed axes. Because it is built from half-angle sines and cosines, the
        ' quaternion always has unit length.
        Dim sinHalfY As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosHalfY As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinHalfZ As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosHalfZ As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinHalfX As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosHalfX As Double = Math.Cos(eulerAngles.X / 2)
        Dim cosYcosZ As Double = cosHalfY * cosHalfZ
        Dim sinYsinZ As Double = sinHalfY * sinHalfZ
        Dim qx As Double = sinHalfX * cosYcosZ - cosHalfX * sinYsinZ
        Dim qy As Double = cosHalfX * sinHalfY * cosHalfZ + sinHalfX * cosHalfY * sinHalfZ
        Dim qz As Double = cosHalfX * cosHalfY * sinHalfZ - sinHalfX * sinHalfY * cosHalfZ
        Dim qw As Double = cosHalfX * cosYcosZ + sinHalfX * sinYsinZ
        Dim oMatrix As Matrix4X4 = New Matrix4X4
        ' Slots 0–2, 4–6 and 8–10 take the rotated X, Y and Z axes. For example, angles (0, −π/2,
        ' 0) give qy = −0.7071 and qw = 0.7071, so slots 0–2 become (0, 0, 1) and slots 8–10
        ' become (−1, 0, 0).
        oMatrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        oMatrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        oMatrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        oMatrix.SetIndexValue(3, 0)
        oMatrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        oMatrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        oMatrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        oMatrix.SetIndexValue(7, 0)
        oMatrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        oMatrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        oMatrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        oMatrix.SetIndexValue(11, 0)
        ' Slots 12–14 carry the translation unrotated and slot 15 is 1; slots 3, 7 and 11 stay 0,
        ' so the matrix has no projective part.
        oMatrix.SetIndexValue(12, translation.X)
        oMatrix.SetIndexValue(13, translation.Y)
        oMatrix.SetIndexValue(14, translation.Z)
        oMatrix.SetIndexValue(15, 1)
        Return oMatrix
    End Function

    ''' <summary>
    ''' Every part follows the same steps. It builds a local placement, combines it with a shared
    ''' frame and resets the helper's matrix. It then creates the geometry around the local origin,
    ''' transforms it once and stores it under a fixed name. Any exception stops the run at the part
    ''' that raised it.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' Used only for the cylinders and the elliptical dish; boxes, bends and tabs are built
            ' directly from outlines.
            Dim oSymbolGeomHelper As SymbolGeometryHelper = New SymbolGeometryHelper

            'Transformation matrix
            Dim oMatrix1 As Matrix4X4 = New Matrix4X4
            ' oMatrix1 to oMatrix4 start as new matrices, but each is replaced by a
            ' GetTransformationMatrix result before it is used.
            Dim oMatrix2 As Matrix4X4 = New Matrix4X4
            Dim oMatrix3 As Matrix4X4 = New Matrix4X4
            Dim oMatrix4 As Matrix4X4 = New Matrix4X4

            ' Insert your code for output 13(Top Bracket)
            Dim oTranslation As Vector
            Dim oRotation As Vector
            Dim oGeometry3d As Geometry3d
            Dim oPosColl As Collection(Of Position)

            ' oMatrix2 is the lower bracket's frame, moved down DimTBrDep and turned DimRotAngle
            ' about X; Box1 through Cylinder2 are combined with it.
            oTranslation = New Vector(0, 0, -DimTBrDep.Value)
            oRotation = New Vector(DimRotAngle.Value, 0, 0)
            oMatrix2 = GetTransformationMatrix(oTranslation, oRotation)

            ' Flat span of the lower bracket, of length DimBrL − 0.0127 − DimBrTh. With defaults
            ' this is 0.33655, so its ends at ±0.168275 land exactly on the BracketBend centres,
            ' DimBrL/2 − 0.00635 − DimBrTh/2.
            If (DimBrTh.Value > 0) Then
                oTranslation = New Vector(0, 0, -DimRotAxis.Value)
                ' The −π/2 turn about Y puts (0, 0, 1) in slots 0–2, so the extrusion direction +X
                ' of the outline becomes +Z, and the outline's long side lies along X.
                oRotation = New Vector(0, -PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix2 * oMatrix1

                ' The helper's active matrix is reset to a new Matrix4X4 before every part, and
                ' all placement comes from the explicit Transform call that follows.
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oPosColl = New Collection(Of Position)
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -(DimBrL.Value - 0.0127 - DimBrTh.Value) / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, -(DimBrL.Value - 0.0127 - DimBrTh.Value) / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, (DimBrL.Value - 0.0127 - DimBrTh.Value) / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, (DimBrL.Value - 0.0127 - DimBrTh.Value) / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -(DimBrL.Value - 0.0127 - DimBrTh.Value) / 2, False))

                ' The closed five-point outline lies in the local YZ plane (first and last points
                ' equal), and Projection3d sweeps it DimBrTh along local +X.
                oGeometry3d = New Projection3d(New LineString3d(oPosColl), New Vector(1, 0, 0), DimBrTh.Value, True)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("Box1") = oGeometry3d
            End If

            ' Insert your code for output 14(Box2)
            If (DimRotAxis.Value - 0.00635 - DimBrTh.Value / 2 > 0) Then
                oTranslation = New Vector(DimBrL.Value / 2 - DimBrTh.Value / 2, 0, 0)
                ' The +π/2 turn about Y maps the sweep direction +X onto (0, 0, −1). The leg
                ' therefore runs from z = 0 at x = DimBrL/2 − DimBrTh/2 (0.174625 by default)
                ' through the leg length.
                oRotation = New Vector(0, PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix2 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oPosColl = New Collection(Of Position)
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, -DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -DimBrTh.Value / 2, False))

                oGeometry3d = New Projection3d(New LineString3d(oPosColl), New Vector(1, 0, 0), DimRotAxis.Value - 0.00635 - DimBrTh.Value / 2, True)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("Box2") = oGeometry3d
            End If

            ' Insert your code for output 15(Box3)
            If (DimRotAxis.Value - 0.00635 - DimBrTh.Value / 2 > 0) Then
                ' Mirror of Box2 at negative x; the same length test is used, so the two legs
                ' appear or vanish together.
                oTranslation = New Vector(-DimBrL.Value / 2 + DimBrTh.Value / 2, 0, 0)
                oRotation = New Vector(0, PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix2 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oPosColl = New Collection(Of Position)
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, -DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -DimBrTh.Value / 2, False))

                oGeometry3d = New Projection3d(New LineString3d(oPosColl), New Vector(1, 0, 0), DimRotAxis.Value - 0.00635 - DimBrTh.Value / 2, True)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("Box3") = oGeometry3d
            End If

            ' Insert your code for output 6(Bracket Bend1)
            oTranslation = New Vector(DimBrL.Value / 2 - 0.00635 - DimBrTh.Value / 2, 0, -DimRotAxis.Value + DimBrTh.Value / 2)
            oRotation = New Vector(PI / 2, 0, 0)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix2 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

            oPosColl = New Collection(Of Position)
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, -DimBrW.Value / 2))
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, DimBrW.Value / 2))
            oPosColl.Add(New Position(0, DimBrTh.Value / 2, DimBrW.Value / 2))
            oPosColl.Add(New Position(0, DimBrTh.Value / 2, -DimBrW.Value / 2))
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, -DimBrW.Value / 2))

            ' The DimBrTh by DimBrW outline is revolved a quarter turn about a Z-parallel axis
            ' through (0, 0.00635, 0), which gives a bend whose centreline radius is 0.00635.
            oGeometry3d = New Revolution3d(New LineString3d(oPosColl), New Vector(0, 0, 1), New Position(0, 0.00635, 0), PI / 2, True)
            oGeometry3d.Transform(oMatrix1)
            Me.SimplePhysical.Outputs("BracketBend1") = oGeometry3d

            ' Insert your code for output 7(Bracket Bend2)
            oTranslation = New Vector(-DimBrL.Value / 2 + 0.00635 + DimBrTh.Value / 2, 0, -DimRotAxis.Value + DimBrTh.Value / 2)
            ' Mirror at negative x; the extra π about Z turns the same quarter-turn solid to face
            ' the other leg.
            oRotation = New Vector(PI / 2, 0, PI)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix2 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

            oPosColl = New Collection(Of Position)
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, -DimBrW.Value / 2))
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, DimBrW.Value / 2))
            oPosColl.Add(New Position(0, DimBrTh.Value / 2, DimBrW.Value / 2))
            oPosColl.Add(New Position(0, DimBrTh.Value / 2, -DimBrW.Value / 2))
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, -DimBrW.Value / 2))

            oGeometry3d = New Revolution3d(New LineString3d(oPosColl), New Vector(0, 0, 1), New Position(0, 0.00635, 0), PI / 2, True)
            oGeometry3d.Transform(oMatrix1)
            Me.SimplePhysical.Outputs("BracketBend2") = oGeometry3d

            ' Insert your code for output 4(Cylinder1)
            If (DimBrTh.Value > 0) Then
                ' End pieces on the bracket axis at x = ±DimBrL/2, with radius DimBrW/2 and length
                ' DimBrTh. The half turn about Z makes Cylinder1 the mirror placement of
                ' Cylinder2.
                oTranslation = New Vector(DimBrL.Value / 2, 0, 0)
                oRotation = New Vector(0, 0, PI)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix2 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oGeometry3d = oSymbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBrW.Value / 2, DimBrTh.Value)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("Cylinder1") = oGeometry3d
            End If

            ' Insert your code for output 5(Cylinder2)
            If (DimBrTh.Value > 0) Then
                ' Zero angles leave Cylinder2 in the helper's own orientation, only moved to
                ' −DimBrL/2.
                oTranslation = New Vector(-DimBrL.Value / 2, 0, 0)
                oRotation = New Vector(0, 0, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix2 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oGeometry3d = oSymbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBrW.Value / 2, DimBrTh.Value)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("Cylinder2") = oGeometry3d
            End If
            ' Built from the same translation and angle as oMatrix2, so the body parts share the
            ' lower bracket's frame.
            oTranslation = New Vector(0, 0, -DimTBrDep.Value)
            oRotation = New Vector(DimRotAngle.Value, 0, 0)
            oMatrix3 = GetTransformationMatrix(oTranslation, oRotation)
            ' Insert your code for output 8(Hat)
            If (DimHatDep.Value > 0) Then

                ' Hat, HatLower, Housing, Lumenaire1 and LED all use this +π/2 turn about Y, and
                ' their Z offsets grow by exactly the length of the piece placed before them.
                oTranslation = New Vector(0, 0, -DimRotAxis.Value)
                oRotation = New Vector(0, PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix3 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oGeometry3d = oSymbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimHeadDia.Value / 2, DimHatDep.Value)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("Hat") = oGeometry3d
            End If

            ' Insert your code for output 9(HatLower)
            If (DimHatDep.Value > 0) Then
                oTranslation = New Vector(0, 0, -DimHatDep.Value - DimRotAxis.Value)
                oRotation = New Vector(0, PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix3 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                ' HatLower is 2% narrower than the Hat (0.98 × DimHeadDia/2) and starts one
                ' DimHatDep further along.
                oGeometry3d = oSymbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimHeadDia.Value * 0.98 / 2, DimHatDep.Value)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("HatLower") = oGeometry3d
            End If

            ' Insert your code for output 10(Hinge Lower 1)
            oTranslation = New Vector(0, DimHeadDia.Value / 2 * 0.98, -DimHatDep.Value / 4 - DimHatDep.Value - DimRotAxis.Value)
            oRotation = New Vector(PI, 0, PI / 2)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix3 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            oPosColl = New Collection(Of Position)
            ' The outer outline is 0.03175 wide and 0.00635 tall and sits at a reach of (DimHatWid
            ' − DimHeadDia)/2 + 0.02 × DimHeadDia/2. Ruled3d joins it to the DimHatDep/2-tall base
            ' outline at z = 0, which forms a tapered tab.
            oPosColl.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oPosColl.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oPosColl.Add(New Position(-0.015875, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oPosColl.Add(New Position(0.015875, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oPosColl.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            ' The 0.98 radius and the 0.02 reach factor pair so that radius plus reach is
            ' DimHatWid/2; with defaults, 0.134417 + 0.015824 = 0.150241.
            Dim oPosColl1 As Collection(Of Position) = New Collection(Of Position)
            oPosColl1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.015875, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.015875, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))


            oGeometry3d = New Ruled3d(New LineString3d(oPosColl), New LineString3d(oPosColl1), True)

            ' The extra matrix only reorders axes: each row and column holds a single 1 and the
            ' translation is zero. It is multiplied with oMatrix1 so the tab needs just one
            ' Transform call.
            oGeometry3d.Transform(oMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            Me.SimplePhysical.Outputs("HingeLower1") = oGeometry3d

            ' Insert your code for output 11(Hinge Lower 2)
            oTranslation = New Vector(0, -(DimHeadDia.Value / 2) * 0.98, -DimHatDep.Value / 4 - DimHatDep.Value - DimRotAxis.Value)
            oRotation = New Vector(PI, 0, -PI / 2)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix3 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            oPosColl = New Collection(Of Position)
            oPosColl.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oPosColl.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oPosColl.Add(New Position(-0.015875, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oPosColl.Add(New Position(0.015875, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oPosColl.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oPosColl1 = New Collection(Of Position)
            oPosColl1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.015875, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.015875, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))


            oGeometry3d = New Ruled3d(New LineString3d(oPosColl), New LineString3d(oPosColl1), True)

            oGeometry3d.Transform(oMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            Me.SimplePhysical.Outputs("HingeLower2") = oGeometry3d

            ' Insert your code for output 16(Hinge Upper 1)
            oTranslation = New Vector(0, DimHeadDia.Value / 2 * 0.99, DimHatDep.Value / 4 - DimHatDep.Value - DimRotAxis.Value)
            oRotation = New Vector(0, 0, PI / 2)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix3 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            oPosColl = New Collection(Of Position)
            oPosColl.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(-0.015875, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(0.015875, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl1 = New Collection(Of Position)
            oPosColl1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.015875, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.015875, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))


            oGeometry3d = New Ruled3d(New LineString3d(oPosColl), New LineString3d(oPosColl1), True)

            oGeometry3d.Transform(oMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            Me.SimplePhysical.Outputs("HingeUpper1") = oGeometry3d

            ' Insert your code for output 17(Hinge Upper 2)
            oTranslation = New Vector(0, -(DimHeadDia.Value / 2) * 0.99, DimHatDep.Value / 4 - DimHatDep.Value - DimRotAxis.Value)
            oRotation = New Vector(0, 0, -PI / 2)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix3 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            oPosColl = New Collection(Of Position)
            oPosColl.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(-0.015875, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(0.015875, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl1 = New Collection(Of Position)
            oPosColl1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.015875, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.015875, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))


            oGeometry3d = New Ruled3d(New LineString3d(oPosColl), New LineString3d(oPosColl1), True)

            oGeometry3d.Transform(oMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            Me.SimplePhysical.Outputs("HingeUpper2") = oGeometry3d

            ' Insert your code for output 2(Housing)
            If (DimHeadDep.Value - (DimHatDep.Value * 2 + DimHatDep.Value / 6 + DimHatDep.Value / 2) > 0) Then

                ' With defaults the stack is Hat 0.051562, HatLower 0.051562, Housing 0.110659,
                ' Lumenaire1 0.008594 and a dish allowance of 0.025781. These sum to 0.248158,
                ' which is DimHeadDep.
                oTranslation = New Vector(0, 0, -DimHatDep.Value * 2 - DimRotAxis.Value)
                oRotation = New Vector(0, PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix3 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                ' The housing length is what DimHeadDep leaves after its fixed shares; the part is
                ' skipped when that length is zero or negative.
                oGeometry3d = oSymbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimHousDia.Value / 2, DimHeadDep.Value - (DimHatDep.Value * 2 + DimHatDep.Value / 6 + DimHatDep.Value / 2))
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("Housing") = oGeometry3d
            End If

            ' Insert your code for output 18(LED)
            oTranslation = New Vector(0, 0, -DimHatDep.Value * 2 - (DimHeadDep.Value - (DimHatDep.Value * 2 + DimHatDep.Value / 6 + DimHatDep.Value / 2)) - DimHatDep.Value / 6 - DimRotAxis.Value)
            oRotation = New Vector(0, PI / 2, 0)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix3 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

            ' The dish radius is 0.8 × DimHeadDia/2, and its other two sizes are DimHatDep/2, the
            ' share held back in the housing formula.
            oGeometry3d = oSymbolGeomHelper.CreateEllipticalDish(Me.OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value / 2, DimHatDep.Value / 2)
            oGeometry3d.Transform(oMatrix1)

            Me.SimplePhysical.Outputs("LED") = oGeometry3d

            ' Insert your code for output 3(Lumenaire1)
            If (DimHatDep.Value / 6 > 0) Then

                ' Sits right after Housing and is DimHatDep/6 long; the test above is true exactly
                ' when DimHatDep > 0.
                oTranslation = New Vector(0, 0, -DimHatDep.Value * 2 - (DimHeadDep.Value - (DimHatDep.Value * 2 + DimHatDep.Value / 6 + DimHatDep.Value / 2)) - DimRotAxis.Value)
                oRotation = New Vector(0, PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix3 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oGeometry3d = oSymbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimHeadDia.Value * 0.9 / 2, DimHatDep.Value / 6)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("Lumenaire1") = oGeometry3d
            End If

            ' Insert your code for output 19(Mount1)
            oTranslation = New Vector(DimHeadDia.Value / 2 * 0.99, 0, -DimHatDep.Value / 4 - DimRotAxis.Value)
            oRotation = New Vector(PI, 0, 0)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix3 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            oPosColl = New Collection(Of Position)
            oPosColl.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl1 = New Collection(Of Position)
            oPosColl1.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))


            oGeometry3d = New Ruled3d(New LineString3d(oPosColl), New LineString3d(oPosColl1), True)

            oGeometry3d.Transform(oMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            Me.SimplePhysical.Outputs("Mount1") = oGeometry3d

            ' Insert your code for output 20(Mount2)
            oTranslation = New Vector(-DimHeadDia.Value / 2 * 0.99, 0, -DimHatDep.Value / 4 - DimRotAxis.Value)
            oRotation = New Vector(PI, 0, PI)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix3 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            oPosColl = New Collection(Of Position)
            oPosColl.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oPosColl1 = New Collection(Of Position)
            oPosColl1.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0))
            oPosColl1.Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0))
            oPosColl1.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))


            oGeometry3d = New Ruled3d(New LineString3d(oPosColl), New LineString3d(oPosColl1), True)

            oGeometry3d.Transform(oMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            Me.SimplePhysical.Outputs("Mount2") = oGeometry3d
            ' Zero translation and zero angles give qw = 1 and the identity matrix. The top
            ' bracket parts that follow are therefore placed in the symbol's own frame and ignore
            ' DimRotAngle.
            oTranslation = New Vector(0, 0, 0)
            oRotation = New Vector(0, 0, 0)
            oMatrix4 = GetTransformationMatrix(oTranslation, oRotation)

            ' Insert your code for output 1(TBox1)
            If (DimBrTh.Value > 0) Then
                oTranslation = New Vector(0, 0, 0)
                ' With no offset, +X maps onto (0, 0, −1), so this plate starts at the symbol
                ' origin and runs DimBrTh along that direction.
                oRotation = New Vector(0, PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix4 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oPosColl = New Collection(Of Position)
                ' The top flat length is DimBrL - 2 x 0.00635 - 3 x DimBrTh. With defaults this is
                ' 0.32385, so its ends at ±0.161925 meet the TBracketBend centres, DimBrL/2 -
                ' 0.00635 - 1.5 x DimBrTh.
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -(DimBrL.Value - 0.0127 - DimBrTh.Value * 3) / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, -(DimBrL.Value - 0.0127 - DimBrTh.Value * 3) / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, (DimBrL.Value - 0.0127 - DimBrTh.Value * 3) / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, (DimBrL.Value - 0.0127 - DimBrTh.Value * 3) / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -(DimBrL.Value - 0.0127 - DimBrTh.Value * 3) / 2, False))

                oGeometry3d = New Projection3d(New LineString3d(oPosColl), New Vector(1, 0, 0), DimBrTh.Value, True)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("TBox1") = oGeometry3d
            End If

            ' Insert your code for output 2(TBox2)
            If (DimTBrDep.Value - 0.00635 - DimBrTh.Value / 2 > 0) Then
                ' Each leg starts at z = −0.00635 − DimBrTh/2 and runs DimTBrDep − 0.00635 −
                ' DimBrTh/2, so it ends exactly at z = −DimTBrDep, the lower bracket frame's
                ' origin. Defaults give x = 0.168275 and a run from −0.009525 to −0.127.
                oTranslation = New Vector(DimBrL.Value / 2 - DimBrTh.Value * 1.5, 0, -0.00635 - DimBrTh.Value / 2)
                oRotation = New Vector(0, PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix4 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oPosColl = New Collection(Of Position)
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, -DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -DimBrTh.Value / 2, False))

                oGeometry3d = New Projection3d(New LineString3d(oPosColl), New Vector(1, 0, 0), DimTBrDep.Value - 0.00635 - DimBrTh.Value / 2, True)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("TBox2") = oGeometry3d
            End If

            ' Insert your code for output 3(TBox3)
            If (DimTBrDep.Value - 0.00635 - DimBrTh.Value / 2 > 0) Then
                ' Mirror of TBox2 at negative x, using the same length test, so the two legs
                ' appear or vanish together.
                oTranslation = New Vector(-DimBrL.Value / 2 + DimBrTh.Value * 1.5, 0, -0.00635 - DimBrTh.Value / 2)
                oRotation = New Vector(0, PI / 2, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix4 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oPosColl = New Collection(Of Position)
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, -DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, DimBrW.Value / 2, DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, DimBrTh.Value / 2, False))
                oPosColl.Add(New Position(0, -DimBrW.Value / 2, -DimBrTh.Value / 2, False))

                oGeometry3d = New Projection3d(New LineString3d(oPosColl), New Vector(1, 0, 0), DimTBrDep.Value - 0.00635 - DimBrTh.Value / 2, True)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("TBox3") = oGeometry3d
            End If

            ' Insert your code for output 4(TBracketBend1)
            oTranslation = New Vector(DimBrL.Value / 2 - 0.00635 - DimBrTh.Value * 1.5, 0, -DimBrTh.Value / 2)
            oRotation = New Vector(-PI / 2, 0, 0)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix4 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

            oPosColl = New Collection(Of Position)
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, -DimBrW.Value / 2))
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, DimBrW.Value / 2))
            oPosColl.Add(New Position(0, DimBrTh.Value / 2, DimBrW.Value / 2))
            oPosColl.Add(New Position(0, DimBrTh.Value / 2, -DimBrW.Value / 2))
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, -DimBrW.Value / 2))

            oGeometry3d = New Revolution3d(New LineString3d(oPosColl), New Vector(0, 0, 1), New Position(0, 0.00635, 0), PI / 2, True)
            oGeometry3d.Transform(oMatrix1)
            Me.SimplePhysical.Outputs("TBracketBend1") = oGeometry3d

            ' Insert your code for output 5(TBracketBend2)
            oTranslation = New Vector(-DimBrL.Value / 2 + 0.00635 + DimBrTh.Value * 1.5, 0, -DimBrTh.Value / 2)
            ' Mirror of TBracketBend1 at negative x, using an added π about Z.
            oRotation = New Vector(-PI / 2, 0, PI)
            oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
            oMatrix1 = oMatrix4 * oMatrix1

            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

            oPosColl = New Collection(Of Position)
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, -DimBrW.Value / 2))
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, DimBrW.Value / 2))
            oPosColl.Add(New Position(0, DimBrTh.Value / 2, DimBrW.Value / 2))
            oPosColl.Add(New Position(0, DimBrTh.Value / 2, -DimBrW.Value / 2))
            oPosColl.Add(New Position(0, -DimBrTh.Value / 2, -DimBrW.Value / 2))

            oGeometry3d = New Revolution3d(New LineString3d(oPosColl), New Vector(0, 0, 1), New Position(0, 0.00635, 0), PI / 2, True)
            oGeometry3d.Transform(oMatrix1)
            Me.SimplePhysical.Outputs("TBracketBend2") = oGeometry3d

            ' Insert your code for output 6(TCylinder1)
            If (DimBrTh.Value > 0) Then
                ' Placed at the legs' depth z = −DimTBrDep and at x = ±(DimBrL/2 − DimBrTh), one
                ' DimBrThs inboard of the lower Cylinders. Because oMatrix4 places them, they do
                ' not follow DimRotAngle.
                oTranslation = New Vector(DimBrL.Value / 2 - DimBrTh.Value, 0, -DimTBrDep.Value)
                oRotation = New Vector(0, 0, PI)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix4 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oGeometry3d = oSymbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBrW.Value / 2, DimBrTh.Value)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("TCylinder1") = oGeometry3d
            End If

            ' Insert your code for output 7(TCylinder2)
            If (DimBrTh.Value > 0) Then
                oTranslation = New Vector(-DimBrL.Value / 2 + DimBrTh.Value, 0, -DimTBrDep.Value)
                oRotation = New Vector(0, 0, 0)
                oMatrix1 = GetTransformationMatrix(oTranslation, oRotation)
                oMatrix1 = oMatrix4 * oMatrix1

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

                oGeometry3d = oSymbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBrW.Value / 2, DimBrTh.Value)
                oGeometry3d.Transform(oMatrix1)
                Me.SimplePhysical.Outputs("TCylinder2") = oGeometry3d
            End If

        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs apart from ConstructOutputs and only manages the assembly-level datum and the weight/CG
    ''' call.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' CType raises InvalidCastException when the occurrence is not Equipment, and the Catch
        ' passes it on unchanged.
        Try
            ' Add equipment initialization
            _equipment = CType(MyBase.Occurrence, Equipment)

            ' Insert code for DatumPoint1 creation
            If (Not DatumPoint1.HasBeenDeletedByUser) Then
                ' For a datum the user has not deleted there are three cases. If it is missing it
                ' is created; if it exists and is not user-controlled it is repositioned; if it is
                ' user-controlled it is left as the user set it.
                If (DatumPoint1.Output Is Nothing) Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf (Not IsBehaviorControlledByUser(DatumPoint1.Output)) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed only while the user controls the datum's
                ' behaviour.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ' EvaluateWeightCG has an empty body, so this call computes and sets nothing.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the datum shape in the Graphic aspect with AxisDirection.X at the parent origin. It
    ''' then applies EvaluateDatumPoint1, so new and re-evaluated datums are positioned by the same
    ''' code.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        'Position'
        Dim oRelativePos As Position = New Position(0, 0, 0)

        'CREATE THE CHILD SHAPE
        Dim oDatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Graphic, AxisDirection.X, oRelativePos, False)
        Dim retVal As BusinessObject = oDatumPoint1
        EvaluateDatumPoint1(retVal)

        Return retVal
    End Function

    ''' <summary>
    ''' Receives a GenericShape as a BusinessObject; the assignment below converts it implicitly.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim oDatumPoint1 As GenericShape = businessObject

        'Position'
        Dim oRelativePos As Position = New Position(0, 0, 0)

        'CALCULATE POSITION OF CHILD SHAPE RELATIVE TO PARENT
        SetChildPositonRelativeToParent(oDatumPoint1, oRelativePos)
    End Sub

    ''' <summary>
    ''' Returns radians in the open range (−π/2, π/2); for example, ArcTan(1) returns π/4.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG with an empty body; EvaluateAssembly calls it with the occurrence
    ''' at the end of each run.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
