' Builds a parametric equipment symbol from a catalog part and six length inputs (A, B, C, D, F,
' H). ConstructOutputs creates each solid of the physical aspect at the local origin, then moves
' it with a matrix from GetTransformationMatrix. Some solids are first placed in one of two shared
' tilted frames. EvaluateAssembly creates or refreshes a datum point and a cable port, then calls
' EvaluateWeightCG. It must store the occurrence in _equipment first, because the port code reads
' its part number and placement matrix. The cable port uses the same offset and rotation as the
' Hub solid, so the two stay aligned.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle

Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Common.Middle.Services

#Region "FSQC1"
''' <summary>
''' The class attributes are read by the symbol framework. All geometry below depends only on the
''' Visible Inputs declared in this class.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class FSQC1
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Members"
    ''' <summary>
    ''' Holds the occurrence cast to Equipment. It is assigned at the start of EvaluateAssembly and
    ''' read by CreateCablePort1 and EvaluateCablePort1, so those must not run before that
    ''' assignment.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Inputs"
#Region "Hidden Constants"
#End Region

#Region "Visible Inputs"
    ''' <summary>
    ''' The first argument of each input attribute fixes its position in the input list, from 1 to
    ''' 7. The catalog part comes first.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' The trailing numbers are the declared default values. The worked examples in
    ''' ConstructOutputs use them: A 0.254, B 0.079248, C 0.009652, D 0.14605, F 0.12065, H 0.01905.
    ''' </summary>
    <InputDouble(2, "DimFSQC_A", "A", 0.254)> Public DimFSQC_A As InputDouble
    <InputDouble(3, "DimFSQC_B", "B", 0.079248)> Public DimFSQC_B As InputDouble
    <InputDouble(4, "DimFSQC_C", "C", 0.009652)> Public DimFSQC_C As InputDouble
    <InputDouble(5, "DimFSQC_D", "D", 0.14605)> Public DimFSQC_D As InputDouble
    <InputDouble(6, "DimFSQC_F", "F", 0.12065)> Public DimFSQC_F As InputDouble
    <InputDouble(7, "DimFSQC_H", "H", 0.01905)> Public DimFSQC_H As InputDouble
#End Region
#End Region

#Region "Outputs"
#Region "DatumOutputs"
    ''' <summary>
    ''' Output index 1. Its shape is built by CreateDatumPoint1 in EvaluateAssembly, not in
    ''' ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.None)> Public DatumPoint1 As AssemblyOutput
#End Region

#Region "Ports"
    ''' <summary>
    ''' Output index 2, the cable port. Its location and normal are recomputed from the inputs by
    ''' EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> Public CablePort1 As AssemblyOutput
#End Region

#Region "CableTrayPorts"
#End Region

#Region "Aspects"
    ''' <summary>
    ''' Every solid made in ConstructOutputs is stored under a named key in this aspect's Outputs.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition
#End Region
#End Region

#Region "Ports Classes"
    ''' <summary>
    ''' Flattens the fields of a PipePortDef into plain public fields.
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
        ''' Copies each field from the definition. The With block adds nothing, because every member
        ''' is written with an explicit pipePortDef prefix.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            With pipePortDef
                Me.EndPractice = pipePortDef.EndPractice
                Me.EndPreparation = pipePortDef.EndPreparation
                Me.EndStandard = pipePortDef.EndStandard
                Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
                Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
                Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
                Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
                ' FlangeProjection and SeatingDepth take the definition's values only when
                ' TerminationClass is 5. Otherwise they are zero, while the combined fields
                ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are always
                ' copied as is.
                If pipePortDef.TerminationClass = 5 Then
                    Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                    Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
                Else
                    Me.FlangeProjection = 0
                    Me.SeatingDepth = 0
                End If
                ' CInt converts FlowDirection to an integer before it widens into the Long field.
                Me.FlowDirection = CInt(pipePortDef.FlowDirection)
                Me.ID = pipePortDef.Id
                Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
                Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
                ' NPD keeps only the size number. The unit text is kept separately in NPDUnitType.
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
            End With
        End Sub

    End Class
#End Region

#Region "Privete Functions"

    ''' <summary>
    ''' Builds a 4x4 rigid transform from three rotation angles in radians (X, Y, Z) and a
    ''' translation. It first forms a unit quaternion from the half-angle sines and cosines, then
    ''' expands it into a rotation matrix. The result is returned as Object, so every caller casts
    ''' it back with CType to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector) As Object
        'Description :  This function calculates the matrix
        'Return      : Matrix that is created

        'Local Variables
        Dim cosAlpha As Double
        Dim sinAlpha As Double
        Dim cosBeta As Double
        Dim sinBeta As Double
        Dim cosGamma As Double
        Dim sinGamma As Double

        Dim q0 As Double
        Dim q1 As Double
        Dim q2 As Double
        Dim q3 As Double
        Dim transformArray As Matrix4X4

        ' Each sine and cosine uses half the angle, as the quaternion form requires.
        sinBeta = Math.Sin(eulerAngles.Y / 2)
        cosBeta = Math.Cos(eulerAngles.Y / 2)

        sinGamma = Math.Sin(eulerAngles.Z / 2)
        cosGamma = Math.Cos(eulerAngles.Z / 2)

        sinAlpha = Math.Sin(eulerAngles.X / 2)
        cosAlpha = Math.Cos(eulerAngles.X / 2)

        Dim cosBetacosGamma As Double
        cosBetacosGamma = cosBeta * cosGamma

        Dim sinBetasinGamma As Double
        sinBetasinGamma = sinBeta * sinGamma

        ' q3 is the scalar part of the quaternion, and q0, q1, q2 are its X, Y, Z parts. Example:
        ' angles (0, 0, -pi/2) give sinGamma -0.7071 and cosGamma 0.7071, so q0 = q1 = 0, q2 =
        ' -0.7071 and q3 = 0.7071.
        q0 = sinAlpha * cosBetacosGamma - cosAlpha * sinBetasinGamma
        q1 = cosAlpha * sinBeta * cosGamma + sinAlpha * cosBeta * sinGamma
        q2 = cosAlpha * cosBeta * sinGamma - sinAlpha * sinBeta * cosGamma
        q3 = cosAlpha * cosBetacosGamma + sinAlpha * sinBetasinGamma

        transformArray = New Matrix4X4()

        ' Indexes 0-2, 4-6 and 8-10 hold the rotated X, Y and Z axes. With the quaternion above,
        ' index 0 is 0.5 - 0.5 = 0, index 1 is -1 and index 4 is 1. The X axis becomes (0, -1, 0)
        ' and Y becomes (1, 0, 0), which is a -90 degree turn about Z.
        transformArray.SetIndexValue(0, q3 * q3 + q0 * q0 - q1 * q1 - q2 * q2)
        transformArray.SetIndexValue(1, 2 * q0 * q1 + 2 * q3 * q2)
        transformArray.SetIndexValue(2, 2 * q0 * q2 - 2 * q3 * q1)
        transformArray.SetIndexValue(3, 0)

        transformArray.SetIndexValue(4, 2 * q0 * q1 - 2 * q3 * q2)
        transformArray.SetIndexValue(5, q3 * q3 - q0 * q0 + q1 * q1 - q2 * q2)
        transformArray.SetIndexValue(6, 2 * q1 * q2 + 2 * q3 * q0)
        transformArray.SetIndexValue(7, 0)

        transformArray.SetIndexValue(8, 2 * q0 * q2 + 2 * q3 * q1)
        transformArray.SetIndexValue(9, 2 * q1 * q2 - 2 * q3 * q0)
        transformArray.SetIndexValue(10, q3 * q3 - q0 * q0 - q1 * q1 + q2 * q2)
        transformArray.SetIndexValue(11, 0)

        ' The translation goes in indexes 12-14 with 1 at index 15, so the offset is applied after
        ' the rotation.
        transformArray.SetIndexValue(12, translation.X)
        transformArray.SetIndexValue(13, translation.Y)
        transformArray.SetIndexValue(14, translation.Z)
        transformArray.SetIndexValue(15, 1)

        Return transformArray

    End Function


#End Region

#Region "Override Functions"

    ''' <summary>
    ''' Construct the outputs. 
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim helper As SymbolGeometryHelper
        Dim translation As Vector, eulerAngles As Vector
        Dim controlPoint As ControlPoint
        Dim symbolGeometry4 As Geometry3d
        Dim coGeometry3 As BusinessObject
        Dim Points37 As List(Of Global.Ingr.SP3D.Common.Middle.Position)
        Dim oPR_Points6 As Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
        Dim ElemP6 As Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
        Try
            helper = New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper()
            Dim geomMatrix As Matrix4X4 = New Matrix4X4()
            Dim geomMatrix1 As Matrix4X4 = New Matrix4X4()
            Dim geomMatrix2 As Matrix4X4 = New Matrix4X4()
            'Curve= FSQC
            If DimFSQC_F.Value > 0 Then
                ' The translation centres the extrusion on X and drops it by A/3.4. With the
                ' defaults, x = -0.060325 and z = -0.074706.
                translation = New Vector(-DimFSQC_F.Value / 2, 0, (-(DimFSQC_A.Value / 1.7) / 2))
                eulerAngles = New Vector(0, 0, 0)
                geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                helper.SetActiveMatrix(New Matrix4X4())
                ElemP6 = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                ElemP6.Add(New Position(0, 0, 0))
                ' The closed profile lies in the YZ plane at x = 0; the sixth point repeats the
                ' first to close it. With the defaults, it reaches y = -0.132773 and z = A/1.5 =
                ' 0.169333. After the shift above, that puts its top at about z = 0.0946.
                ElemP6.Add(New Position(0, -DimFSQC_D.Value / 2.75, 0))
                ElemP6.Add(New Position(0, -DimFSQC_D.Value / 1.1, DimFSQC_A.Value / 12))
                ElemP6.Add(New Position(0, -DimFSQC_D.Value / 2.75, (DimFSQC_A.Value / 1.5)))
                ElemP6.Add(New Position(0, 0, DimFSQC_A.Value / 1.5))
                ElemP6.Add(New Position(0, 0, 0))
                ' The profile is swept along +X by length F, with the capped flag set to True.
                symbolGeometry4 = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(ElemP6), New Vector(1, 0, 0), DimFSQC_F.Value, True)
                symbolGeometry4.Transform(geomMatrix)
                SimplePhysical.Outputs("Body") = symbolGeometry4
            End If

            'Cylinder=BOLT
            If DimFSQC_D.Value / 16 > 0 Then
                ' The two bolts mirror each other at x = +B/2 and x = -B/2. Both sit below the
                ' body base by 0.9C. With the defaults, x = ±0.039624 and z = -0.074706 -
                ' 0.0086868 = -0.0833928.
                translation = New Vector(DimFSQC_B.Value / 2, 0, (-(DimFSQC_A.Value / 1.7) / 2) - (DimFSQC_C.Value * 1.8) / 2)
                ' -pi/2 about Z: the worked example in GetTransformationMatrix shows this turns
                ' local X onto -Y.
                eulerAngles = New Vector(0, 0, -1.5707963267948966)
                geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                helper.SetActiveMatrix(New Matrix4X4())
                symbolGeometry4 = helper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_D.Value / 16)
                symbolGeometry4.Transform(geomMatrix)
                SimplePhysical.Outputs("Bolt") = symbolGeometry4
            End If

            'Cylinder=BOLT2
            If DimFSQC_D.Value / 16 > 0 Then
                translation = New Vector(-DimFSQC_B.Value / 2, 0, (-(DimFSQC_A.Value / 1.7) / 2) - (DimFSQC_C.Value * 1.8) / 2)
                eulerAngles = New Vector(0, 0, -1.5707963267948966)
                geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                helper.SetActiveMatrix(New Matrix4X4())
                symbolGeometry4 = helper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_D.Value / 16)
                symbolGeometry4.Transform(geomMatrix)
                SimplePhysical.Outputs("Bolt2") = symbolGeometry4
            End If

            'Cylinder=BOLTPLACEMENT
            If DimFSQC_B.Value * 1.2 > 0 Then
                ' A rectangle D/24 wide in Y and 1.8C tall in Z, centred on the origin, is swept
                ' 1.2B along X. The X shift of -0.6B centres the sweep, and its Z centre matches
                ' the bolts.
                translation = New Vector(-(DimFSQC_B.Value * 1.2) / 2, -(DimFSQC_D.Value / 24) / 2, -(DimFSQC_C.Value * 1.8) / 2 - ((DimFSQC_A.Value / 1.7) / 2))
                eulerAngles = New Vector(0, 0, 0)
                geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                helper.SetActiveMatrix(New Matrix4X4())
                oPR_Points6 = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                oPR_Points6.Add(New Position(0, -(DimFSQC_D.Value / 24) / 2, -(DimFSQC_C.Value * 1.8) / 2, False))
                oPR_Points6.Add(New Position(0, DimFSQC_D.Value / 24 / 2, -(DimFSQC_C.Value * 1.8) / 2, False))
                oPR_Points6.Add(New Position(0, DimFSQC_D.Value / 24 / 2, DimFSQC_C.Value * 1.8 / 2, False))
                oPR_Points6.Add(New Position(0, -(DimFSQC_D.Value / 24) / 2, DimFSQC_C.Value * 1.8 / 2, False))
                oPR_Points6.Add(New Position(0, -(DimFSQC_D.Value / 24) / 2, -(DimFSQC_C.Value * 1.8) / 2, False))

                symbolGeometry4 = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPR_Points6), New Vector(1, 0, 0), DimFSQC_B.Value * 1.2, True)
                symbolGeometry4.Transform(geomMatrix)
                SimplePhysical.Outputs("BoltPlacement") = symbolGeometry4
            End If

            'Cylinder=HUB
            If DimFSQC_B.Value / 2.47 > 0 Then
                ' The same offset and pi/2 turn about Y are repeated in EvaluateCablePort1, so the
                ' cable port lands on this hub. With the defaults, z = 0.254 - 0.1272723 =
                ' 0.1267277 and y = -0.009525.
                translation = New Vector(0, -DimFSQC_H.Value / 2, -(DimFSQC_B.Value * 1.606) + DimFSQC_A.Value)
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                helper.SetActiveMatrix(New Matrix4X4())
                symbolGeometry4 = helper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_H.Value / 2, DimFSQC_B.Value / 2.47)
                symbolGeometry4.Transform(geomMatrix)
                SimplePhysical.Outputs("Hub") = symbolGeometry4
            End If

            ' geomMatrix1 is a shared frame, offset in Y and Z and tilted about X by about -20
            ' degrees. Cover and Cover2 are placed inside it.
            translation = New Vector(0, -DimFSQC_D.Value / 1.98, DimFSQC_B.Value / 2.09)
            eulerAngles = New Vector(-0.3490658503988659, 0, 0)
            geomMatrix1 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            'Cylinder=COVER
            If DimFSQC_D.Value / 4 > 0 Then
                translation = New Vector(0, 0, 0)
                eulerAngles = New Vector(0, 0, -1.5707963267948966)
                geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                ' Composing the shared frame with the local -pi/2 turn about Z places the cover in
                ' the tilted frame instead of the symbol axes.
                geomMatrix = geomMatrix1 * geomMatrix
                helper.SetActiveMatrix(New Matrix4X4())
                symbolGeometry4 = helper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_F.Value / 2, DimFSQC_D.Value / 4)
                symbolGeometry4.Transform(geomMatrix)
                SimplePhysical.Outputs("Cover") = symbolGeometry4
            End If

            'EllipsoidDish=COVER2
            Dim ManufactureFilter As Boolean = True
            ' Cover2 has no size guard, so the dish is always created. Its local offset of D/4
            ' equals the size passed for the Cover cylinder.
            translation = New Vector(0, -DimFSQC_D.Value / 4, 0)
            eulerAngles = New Vector(0, 0, -1.5707963267948966)
            geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            geomMatrix = geomMatrix1 * geomMatrix
            helper.SetActiveMatrix(New Matrix4X4())
            ' The dish size comes from F/2.1, and its other two sizes are both C.
            symbolGeometry4 = helper.CreateEllipticalDish(Me.OccurrenceConnection, DimFSQC_F.Value / 1.05 / 2, DimFSQC_C.Value, DimFSQC_C.Value)
            symbolGeometry4.Transform(geomMatrix)
            SimplePhysical.Outputs("Cover2") = symbolGeometry4

            ' geomMatrix2 is a second shared frame with its own offset and a smaller negative tilt
            ' about X. The three filter cylinders use it.
            translation = New Vector(0, -DimFSQC_D.Value / 1.56, -(DimFSQC_A.Value / 3.98))
            eulerAngles = New Vector(-0.26005405854715513, 0, 0)
            geomMatrix2 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            'Cylinder=FILTER
            If DimFSQC_C.Value > 0 Then
                ' The filter pieces are stacked along local Z: Filter at 0 with size C, Filter2 at
                ' -C with size B/2.3, and Filter3 at -(C + B/2.3). Each offset is the total size
                ' of the pieces before it, so the pieces join end to end.
                translation = New Vector(0, 0, 0)
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                geomMatrix = geomMatrix2 * geomMatrix
                helper.SetActiveMatrix(New Matrix4X4())
                symbolGeometry4 = helper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_B.Value / 2, DimFSQC_C.Value)
                symbolGeometry4.Transform(geomMatrix)
                SimplePhysical.Outputs("Filter") = symbolGeometry4
            End If

            'Cylinder=FILTER2
            If DimFSQC_B.Value / 2.3 > 0 Then
                translation = New Vector(0, 0, -DimFSQC_C.Value)
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                geomMatrix = geomMatrix2 * geomMatrix
                helper.SetActiveMatrix(New Matrix4X4())
                ' B/1.15/2 makes Filter2 slightly wider than the B/2 used by Filter and Filter3.
                symbolGeometry4 = helper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_B.Value / 1.15 / 2, (DimFSQC_B.Value / 2.3))
                symbolGeometry4.Transform(geomMatrix)
                SimplePhysical.Outputs("Filter2") = symbolGeometry4
            End If

            'Cylinder=FILTER3
            If (DimFSQC_C.Value * 1.14) > 0 Then
                translation = New Vector(0, 0, (-DimFSQC_C.Value - (DimFSQC_B.Value / 2.3)))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                geomMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                geomMatrix = geomMatrix2 * geomMatrix
                helper.SetActiveMatrix(New Matrix4X4())
                symbolGeometry4 = helper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_B.Value / 2, DimFSQC_C.Value * 1.14)
                symbolGeometry4.Transform(geomMatrix)
                SimplePhysical.Outputs("Filter3") = symbolGeometry4
            End If
            translation = New Vector(0, -DimFSQC_D.Value / 1.98, DimFSQC_B.Value / 2.09)
            eulerAngles = New Vector(-0.3490658503988659, 0, 0)
            geomMatrix1 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.56, -(DimFSQC_A.Value / 3.98))
            eulerAngles = New Vector(-0.26005405854715513, 0, 0)
            geomMatrix2 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.98, DimFSQC_B.Value / 2.09)
            eulerAngles = New Vector(-0.3490658503988659, 0, 0)
            geomMatrix1 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.56, -(DimFSQC_A.Value / 3.98))
            eulerAngles = New Vector(-0.26005405854715513, 0, 0)
            geomMatrix2 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.98, DimFSQC_B.Value / 2.09)
            eulerAngles = New Vector(-0.3490658503988659, 0, 0)
            geomMatrix1 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.56, -(DimFSQC_A.Value / 3.98))
            eulerAngles = New Vector(-0.26005405854715513, 0, 0)
            geomMatrix2 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.98, DimFSQC_B.Value / 2.09)
            eulerAngles = New Vector(-0.3490658503988659, 0, 0)
            geomMatrix1 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.56, -(DimFSQC_A.Value / 3.98))
            eulerAngles = New Vector(-0.26005405854715513, 0, 0)
            geomMatrix2 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.98, DimFSQC_B.Value / 2.09)
            eulerAngles = New Vector(-0.3490658503988659, 0, 0)
            geomMatrix1 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.56, -(DimFSQC_A.Value / 3.98))
            eulerAngles = New Vector(-0.26005405854715513, 0, 0)
            geomMatrix2 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.98, DimFSQC_B.Value / 2.09)
            eulerAngles = New Vector(-0.3490658503988659, 0, 0)
            geomMatrix1 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimFSQC_D.Value / 1.56, -(DimFSQC_A.Value / 3.98))
            eulerAngles = New Vector(-0.26005405854715513, 0, 0)
            geomMatrix2 = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        Catch ex As Exception
            ' Throw without an argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' For each output the order is the same. A user-deleted output is left alone, and a missing
    ''' one is created. An existing one is recomputed only when the user has not taken control of
    ''' it. CanDeleteIndependently then follows that control state.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' Initialize
        Try
            ' This must come first, because creating or evaluating the cable port reads
            ' _equipment.
            _equipment = DirectCast(MyBase.Occurrence, Equipment)

            ' ----------------------------------
            ' Evaluate DatumPoint1
            ' ----------------------------------
            If DatumPoint1.HasBeenDeletedByUser = False Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()

                    ' Does the output exist and have we control
                ElseIf MyBase.IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If

                DatumPoint1.CanDeleteIndependently = MyBase.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' ----------------------------------
            ' Evaluate CablePort1
            ' ----------------------------------
            If CablePort1.HasBeenDeletedByUser = False Then
                If CablePort1.Output Is Nothing Then
                    ' Create the port
                    CablePort1.Output = CreateCablePort1()

                    ' Does the output exist and have we control
                ElseIf MyBase.IsBehaviorControlledByUser(CablePort1.Output) = False Then
                    EvaluateCablePort1(CablePort1.Output)
                End If

                CablePort1.CanDeleteIndependently = MyBase.IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Runs after both outputs are handled and receives the same occurrence.
            EvaluateWeightCG(MyBase.Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The port is built with the equipment's part number and passed to EvaluateCablePort1 before
    ''' it is returned. The new port is therefore already placed when EvaluateAssembly stores it.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject

        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort1(businessObject)
        Return businessObject

    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)

        Dim cablePort As CablePort = CType(businessObject, CablePort)
        ' Location3dWithOrientation means both a point and a direction are set below.
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.Location3dWithOrientation

        Dim translation As Vector = New Vector(0, -DimFSQC_H.Value / 2, -DimFSQC_B.Value * 1.606 + DimFSQC_A.Value)
        Dim eulerAngles As Vector = New Vector(0, 1.5707963267948966, 0)
        ' The local hub transform is multiplied with the equipment's placement matrix, so the port
        ' follows wherever the equipment is moved or rotated. For an identity placement, the pi/2
        ' turn about Y maps local X to (0, 0, -1).
        Dim Matrix1 As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        ' Origin supplies the port position, and the transformed X axis becomes the port normal.
        cablePort.Location = Matrix1.Origin
        cablePort.NormalVector = Matrix1.XAxis
    End Sub

    Private Function CreateDatumPoint1() As BusinessObject
        Dim location As Position
        location = New Position(0, 0, 0)
        ' The datum is made at the local origin in the reference geometry aspect, with its axis
        ' direction set to Up.
        Dim datumShape As GenericShape = MyBase.CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, Ingr.SP3D.Equipment.Middle.Services.AxisDirection.Up, location, False)

        Dim businessObject As BusinessObject = datumShape
        EvaluateDatumPoint1(businessObject)
        Return businessObject

    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumShape As GenericShape = CType(businessObject, GenericShape)
        Dim OriginPosition As Position 'Local origin
        OriginPosition = New Position(0, 0, 0)
        ' Each refresh puts the datum back at the local origin relative to the parent.
        MyBase.SetChildPositonRelativeToParent(datumShape, OriginPosition)
    End Sub

    ''' <summary>
    ''' Returns the arctangent in radians, in the range -pi/2 to pi/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region

#Region "ICustomWeightCG_Members"

    ''' <summary>
    ''' Implements ICustomWeightCG. EvaluateAssembly calls it last with the equipment occurrence.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region

End Class
#End Region
