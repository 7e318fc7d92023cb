' Builds a parametric equipment symbol from seven catalog dimensions (A, B, C, D, E, F, H) and
' keeps two assembly outputs, a datum point and a cable port, in step with it. ConstructOutputs
' turns the dimensions into named solids in the Physical aspect: an extruded profile body, bolts,
' bolt blocks, a hub, a cover stack and a filter stack. Each solid is placed by a matrix from
' GetTransformationMatrix, and the cover and filter stacks first go through a shared tilted group
' matrix. EvaluateAssembly runs on its own path: it stores the occurrence in _equipment, then
' creates or re-evaluates the outputs. The cable port reuses the hub's offsets and maps them
' through the equipment matrix into global coordinates.
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The base class splits the work in two. ConstructOutputs fills the Physical aspect geometry, and
''' EvaluateAssembly maintains the assembly outputs. ICustomWeightCG lets the framework call
''' EvaluateWeightCG on the occurrence.
''' </summary>
<CacheOption(CType(4, CacheOptionType))>
<VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class FSQC2

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Private Class"

    ''' <summary>
    ''' Flat copy of a pipe port definition. The constructor reads every field from the PipePortDef
    ''' once, so later changes to the definition are not seen here.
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

        ' This constructor is for simple pipe ports
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only socket-type terminations keep a flange projection and seating depth, taken from
            ' the socket offset and socket depth. For every other termination class both are
            ' forced to 0, even when the definition holds values.
            If pipePortDef.TerminationClass = ProcessDataConstants.TerminationClass_SOC Then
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
            ' The nominal size is split into a bare number and its unit string, so both fields are
            ' needed to read NPD correctly.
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

#Region "Private Member Variables"
    ''' <summary>
    ''' Set to the current occurrence at the start of EvaluateAssembly. The cable port create and
    ''' evaluate methods read it, so they depend on EvaluateAssembly having run first.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Inputs"
    ''' <summary>
    ''' Input index 1 is the catalog part. The dimensions take indices 2 to 8, each with a name, a
    ''' label and a default value. The worked numbers below use these defaults.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimFSQC_A", "A", 0.369824)>
    Public DimFSQC_A As InputDouble
    <InputDouble(3, "DimFSQC_B", "B", 0.127)>
    Public DimFSQC_B As InputDouble
    <InputDouble(4, "DimFSQC_C", "C", 0.010414)>
    Public DimFSQC_C As InputDouble
    <InputDouble(5, "DimFSQC_D", "D", 0.1778)>
    Public DimFSQC_D As InputDouble
    <InputDouble(6, "DimFSQC_E", "E", 0.2159)>
    Public DimFSQC_E As InputDouble
    <InputDouble(7, "DimFSQC_F", "F", 0.16129)>
    Public DimFSQC_F As InputDouble
    <InputDouble(8, "DimFSQC_H", "H", 0.0381)>
    Public DimFSQC_H As InputDouble
#End Region

#Region "Outputs"
    ''' <summary>
    ''' Assembly outputs are kept separately from the Physical geometry and are maintained by
    ''' EvaluateAssembly, not by ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' Holds the solids written in ConstructOutputs, keyed by output name. Each key such as "Body"
    ''' or "Filter3" is assigned at most once per run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
#End Region

    ''' <summary>
    ''' Turns a translation and three rotation angles in radians into a 4x4 placement matrix. It
    ''' goes through a unit quaternion built from half-angles. The matrix is returned as Object, and
    ''' callers assign it to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object

        Dim sy As Double = Sin(eulerAngles.Y / 2)
        Dim cy As Double = Cos(eulerAngles.Y / 2)
        Dim sz As Double = Sin(eulerAngles.Z / 2)
        Dim cz As Double = Cos(eulerAngles.Z / 2)
        Dim sx As Double = Sin(eulerAngles.X / 2)
        Dim cx As Double = Cos(eulerAngles.X / 2)

        Dim cc As Double = cy * cz
        Dim ss As Double = sy * sz

        ' These are the standard Z-Y-X (yaw, pitch, roll) Euler-to-quaternion formulas, using the
        ' half-angle sines and cosines computed above. A zero angle gives x = y = z = 0 and w = 1.
        Dim x As Double = sx * cc - cx * ss
        Dim y As Double = cx * sy * cz + sx * cy * sz
        Dim z As Double = cx * cy * sz - sx * sy * cz
        Dim w As Double = cx * cc + sx * ss

        Dim matrix As New Matrix4X4()
        ' Entries 0-2, 4-6 and 8-10 hold the rotated images of the X, Y and Z axes. Example for
        ' angles (0, 0, -PI/2): w = 0.7071 and z = -0.7071, so entries 0-2 are (0, -1, 0) and
        ' entries 4-6 are (1, 0, 0). Local X then maps to -Y, and local Y maps to +X.
        matrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        matrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        matrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        matrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        matrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        matrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        matrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        matrix.SetIndexValue(11, 0)
        ' Entries 12-14 carry the translation, and entry 15 = 1 keeps the matrix affine.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        Return matrix
    End Function

#Region "Construct Outputs"

    ''' <summary>
    ''' Builds every Physical solid from the current dimension values. Most solids are skipped when
    ''' the length that drives them is not positive, while Cover3 is always built. An exception in
    ''' any step stops the remaining outputs.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim localTransformationMatrix As Matrix4X4
            Dim localTraslationVector As Vector, localRotationVector As Vector
            'Declare SymbolGeometryHelper object
            Dim oSymbolHelper As New SymbolGeometryHelper()
            Dim geomBody As Geometry3d
            Dim xaxis As Matrix4X4 = New Matrix4X4()
            Dim normalaxis As Matrix4X4 = New Matrix4X4()

            'Body
            If (DimFSQC_F.Value > 0) Then
                'set matrix
                localTraslationVector = New Vector(-DimFSQC_F.Value / 2, 0, (-DimFSQC_E.Value / 1.1) / 2)
                localRotationVector = New Vector(0, 0, 0)
                ' Shifts the body by -F/2 in X and -(E/1.1)/2 in Z, so the extrusion is centred on
                ' the origin in both directions. With E = 0.2159 the profile height E/1.1 is
                ' 0.19627, so the body spans Z from -0.09814 to +0.09814.
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                ' The helper's active matrix is reset to a fresh matrix before each primitive. No
                ' placement carries over from the previous solid; only the explicit Transform
                ' positions each one.
                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                ' The profile is a closed polygon in the YZ plane (X = 0), ending back at the
                ' origin. It bulges toward -Y: with D = 0.1778 its deepest point is D/1.2 =
                ' 0.1482, and E/2.3 = 0.0939.
                Dim Extended_Points As New Collection(Of Position)
                Extended_Points.Add(New Position(0, 0, 0))
                Extended_Points.Add(New Position(0, -DimFSQC_D.Value / 3, 0))
                Extended_Points.Add(New Position(0, -DimFSQC_D.Value / 1.2, DimFSQC_E.Value / 9))
                Extended_Points.Add(New Position(0, -DimFSQC_E.Value / 2.3, DimFSQC_E.Value / 1.3))
                Extended_Points.Add(New Position(0, -DimFSQC_D.Value / 3.5, DimFSQC_E.Value / 1.1))
                Extended_Points.Add(New Position(0, 0, DimFSQC_E.Value / 1.1))
                Extended_Points.Add(New Position(0, 0, 0))
                ' Extrudes the profile along +X for length F. The True argument is passed to close
                ' the solid; a non-positive F skips the body entirely through the guard above.
                geomBody = New Projection3d(New LineString3d(Extended_Points), New Vector(1, 0, 0), DimFSQC_F.Value, True)

                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Body") = geomBody
            End If

            'Bolt
            If (DimFSQC_C.Value > 0) Then
                'set matrix
                localTraslationVector = New Vector(DimFSQC_B.Value / 2, 0, DimFSQC_E.Value / 2)
                localRotationVector = New Vector(0, 0, -PI / 2)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                ' Each bolt is a cylinder of radius C/2 and length C, rotated -PI/2 about Z. The
                ' four bolts sit at (±B/2, 0, ±E/2); with the defaults that is X = ±0.0635 and Z =
                ' ±0.10795.
                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_C.Value)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Bolt") = geomBody
            End If

            'Bolt2
            If (DimFSQC_C.Value > 0) Then
                'set matrix
                localTraslationVector = New Vector(-DimFSQC_B.Value / 2, 0, DimFSQC_E.Value / 2)
                ' Same cylinder as Bolt, mirrored to -X. Bolt3 and Bolt4 repeat the pair at -E/2.
                localRotationVector = New Vector(0, 0, -PI / 2)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_C.Value)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Bolt2") = geomBody
            End If

            'Bolt3
            If (DimFSQC_C.Value > 0) Then
                'set matrix
                localTraslationVector = New Vector(-DimFSQC_B.Value / 2, 0, -DimFSQC_E.Value / 2)
                localRotationVector = New Vector(0, 0, -PI / 2)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_C.Value)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Bolt3") = geomBody
            End If
            'Bolt4
            If (DimFSQC_C.Value > 0) Then
                'set matrix
                localTraslationVector = New Vector(DimFSQC_B.Value / 2, 0, -DimFSQC_E.Value / 2)
                localRotationVector = New Vector(0, 0, -PI / 2)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_C.Value)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Bolt4") = geomBody
            End If

            'BoltPlacement
            If (DimFSQC_D.Value / 5 > 0) Then
                'set matrix
                localTraslationVector = New Vector(-DimFSQC_D.Value / 5 + DimFSQC_F.Value / 2, -(DimFSQC_C.Value / 1.5) / 2, DimFSQC_B.Value / 4 / 2 + DimFSQC_E.Value / 1.2 / 2)
                ' X = -D/5 + F/2 makes this block's D/5 extrusion end at F/2, the body's +X face.
                ' With the defaults it runs from X = 0.045085 to 0.080645. Z = B/8 + E/2.4 =
                ' 0.015875 + 0.089958 = 0.105833.
                localRotationVector = New Vector(0, 0, 0)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                Dim Extended_Points As New Collection(Of Position)
                ' A closed rectangle in the YZ plane, C/1.5 wide in Y and B/4 tall in Z and
                ' centred on the origin. The last point repeats the first. The Y translation of
                ' -(C/1.5)/2 then moves its Y span to run from -C/1.5 to 0.
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, -(DimFSQC_B.Value / 4) / 2, False))
                Extended_Points.Add(New Position(0, DimFSQC_C.Value / 1.5 / 2, -(DimFSQC_B.Value / 4) / 2, False))
                Extended_Points.Add(New Position(0, DimFSQC_C.Value / 1.5 / 2, DimFSQC_B.Value / 4 / 2, False))
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, DimFSQC_B.Value / 4 / 2, False))
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, -(DimFSQC_B.Value / 4) / 2, False))

                ' Extruded along +X by D/5. The guard D/5 > 0 is the same as D > 0.
                geomBody = New Projection3d(New LineString3d(Extended_Points), New Vector(1, 0, 0), DimFSQC_D.Value / 5, True)

                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("BoltPlacement") = geomBody
            End If

            'BoltPlacement2
            If (DimFSQC_D.Value / 5 > 0) Then
                'set matrix
                localTraslationVector = New Vector(-DimFSQC_F.Value / 2, -(DimFSQC_C.Value / 1.5) / 2, DimFSQC_B.Value / 4 / 2 + DimFSQC_E.Value / 1.2 / 2)
                ' Starts at X = -F/2, so this block's extrusion begins at the body's -X face,
                ' mirroring BoltPlacement.
                localRotationVector = New Vector(0, 0, 0)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                Dim Extended_Points As New Collection(Of Position)
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, -(DimFSQC_B.Value / 4) / 2, False))
                Extended_Points.Add(New Position(0, DimFSQC_C.Value / 1.5 / 2, -(DimFSQC_B.Value / 4) / 2, False))
                Extended_Points.Add(New Position(0, DimFSQC_C.Value / 1.5 / 2, DimFSQC_B.Value / 4 / 2, False))
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, DimFSQC_B.Value / 4 / 2, False))
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, -(DimFSQC_B.Value / 4) / 2, False))
                geomBody = New Projection3d(New LineString3d(Extended_Points), New Vector(1, 0, 0), DimFSQC_D.Value / 5, True)

                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("BoltPlacement2") = geomBody
            End If

            'BoltPlacement3
            If (DimFSQC_D.Value / 5 > 0) Then
                'set matrix
                localTraslationVector = New Vector(-DimFSQC_F.Value / 2, -(DimFSQC_C.Value / 1.5) / 2, (-DimFSQC_B.Value / 4) / 2 - DimFSQC_E.Value / 1.2 / 2)
                ' Same as BoltPlacement2 but at Z = -(B/8 + E/2.4), below the body.
                localRotationVector = New Vector(0, 0, 0)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                Dim Extended_Points As New Collection(Of Position)
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, -(DimFSQC_B.Value / 4) / 2, False))
                Extended_Points.Add(New Position(0, DimFSQC_C.Value / 1.5 / 2, -(DimFSQC_B.Value / 4) / 2, False))
                Extended_Points.Add(New Position(0, DimFSQC_C.Value / 1.5 / 2, DimFSQC_B.Value / 4 / 2, False))
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, DimFSQC_B.Value / 4 / 2, False))
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, -(DimFSQC_B.Value / 4) / 2, False))

                geomBody = New Projection3d(New LineString3d(Extended_Points), New Vector(1, 0, 0), DimFSQC_D.Value / 5, True)

                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("BoltPlacement3") = geomBody
            End If

            'BoltPlacement4
            If (DimFSQC_D.Value / 5 > 0) Then
                'set matrix
                localTraslationVector = New Vector(-DimFSQC_D.Value / 5 + DimFSQC_F.Value / 2, -(DimFSQC_C.Value / 1.5) / 2, (-DimFSQC_B.Value / 4) / 2 - DimFSQC_E.Value / 1.2 / 2)
                ' Same X as BoltPlacement, flush with the +X face, at the lower Z used by
                ' BoltPlacement3.
                localRotationVector = New Vector(0, 0, 0)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                Dim Extended_Points As New Collection(Of Position)
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, -(DimFSQC_B.Value / 4) / 2, False))
                Extended_Points.Add(New Position(0, DimFSQC_C.Value / 1.5 / 2, -(DimFSQC_B.Value / 4) / 2, False))
                Extended_Points.Add(New Position(0, DimFSQC_C.Value / 1.5 / 2, DimFSQC_B.Value / 4 / 2, False))
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, DimFSQC_B.Value / 4 / 2, False))
                Extended_Points.Add(New Position(0, -(DimFSQC_C.Value / 1.5) / 2, -(DimFSQC_B.Value / 4) / 2, False))

                geomBody = New Projection3d(New LineString3d(Extended_Points), New Vector(1, 0, 0), DimFSQC_D.Value / 5, True)

                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("BoltPlacement4") = geomBody
            End If

            'Hub
            If (DimFSQC_B.Value / 4 > 0) Then
                'set matrix
                localTraslationVector = New Vector(0, -DimFSQC_H.Value / 2, DimFSQC_E.Value / 1.1 / 2)
                ' The hub sits at the body's vertical centre E/1.1/2 and is offset -H/2 in Y. It
                ' is rotated -PI/2 about Y, and the formulas above map local X to +Z for that
                ' rotation.
                localRotationVector = New Vector(0, -PI / 2, 0)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                ' Radius H/2 and length B/4. With the defaults that is 0.01905 and 0.03175.
                ' EvaluateCablePort1 reuses these offsets to place the port.
                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_H.Value / 2, DimFSQC_B.Value / 4)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Hub") = geomBody
            End If

            ''------Global Translation-----
            localTraslationVector = New Vector(0, -DimFSQC_B.Value / 1.11, DimFSQC_C.Value * 1.2)
            localRotationVector = New Vector(-21 * PI / 180, 0, 0)
            Dim globalAux_LTM As Matrix4X4 = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''----Cover------
            If (DimFSQC_C.Value * 1.2 > 0) Then
                'set matrix
                localTraslationVector = New Vector(0, 0, 0)
                localRotationVector = New Vector(0, 0, -PI / 2)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)
                ' Combines the group placement with this part's own local placement. The three
                ' cover parts therefore share the same tilt and offset and differ only by their
                ' local Y steps.
                localTransformationMatrix = globalAux_LTM * localTransformationMatrix

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                ' Radius D/3 (D/1.5/2) and length 1.2C.
                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_D.Value / 1.5 / 2, DimFSQC_C.Value * 1.2)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Cover") = geomBody
            End If

            ''----Cover2------
            If (DimFSQC_C.Value / 2.3 > 0) Then
                'set matrix
                localTraslationVector = New Vector(0, -DimFSQC_C.Value * 1.2, 0)
                ' Stepped by -1.2C in Y, which is Cover's length, so Cover2 follows it in the
                ' stack. Its radius is D/2.8 and its length is C/2.3.
                localRotationVector = New Vector(0, 0, -PI / 2)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)
                localTransformationMatrix = globalAux_LTM * localTransformationMatrix

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_D.Value / 1.4 / 2, DimFSQC_C.Value / 2.3)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Cover2") = geomBody
            End If

            ''----Cover3------
            Dim lateralFlag As Boolean = True
            'set matrix
            localTraslationVector = New Vector(0, -DimFSQC_C.Value * 1.2 - DimFSQC_C.Value / 2.3, 0)
            ' Stepped by -(1.2C + C/2.3), the combined length of Cover and Cover2. Unlike the
            ' other solids, Cover3 has no guard, so it is built for any C.
            localRotationVector = New Vector(0, 0, -PI / 2)
            localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)
            localTransformationMatrix = globalAux_LTM * localTransformationMatrix

            oSymbolHelper.SetActiveMatrix(New Matrix4X4())

            ' The dish uses Cover's radius D/3 and C/2.3 for both of its remaining sizes.
            geomBody = oSymbolHelper.CreateEllipticalDish(OccurrenceConnection, DimFSQC_D.Value / 1.5 / 2, DimFSQC_C.Value / 2.3, DimFSQC_C.Value / 2.3)
            geomBody.Transform(localTransformationMatrix)
            SimplePhysical.Outputs("Cover3") = geomBody

            ''------Filter Translation------
            localTraslationVector = New Vector(0, -DimFSQC_C.Value * 10, DimFSQC_E.Value + DimFSQC_B.Value / 1.926 - DimFSQC_A.Value)
            ' Shared placement for the three filter parts. It applies a -15 degree tilt about X
            ' and a translation of (0, -10C, E + B/1.926 - A). With the defaults that is (0,
            ' -0.10414, 0.2159 + 0.06594 - 0.369824 = -0.087984).
            localRotationVector = New Vector(-15 * PI / 180, 0, 0)
            Dim globalFilter_LTM As Matrix4X4 = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Filter------
            If (DimFSQC_B.Value / 1.17 > 0) Then
                'set matrix
                localTraslationVector = New Vector(0, 0, DimFSQC_C.Value / 4)
                ' Each filter part is rotated +PI/2 about Y in its local frame, and the formulas
                ' above map local X to -Z for that rotation. The parts are then offset along local
                ' Z before the group placement is applied.
                localRotationVector = New Vector(0, +PI / 2, 0)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)
                localTransformationMatrix = globalFilter_LTM * localTransformationMatrix

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                ' Radius D/4.84 (D/2.42/2) and length B/1.17, raised by C/4 in local Z.
                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_D.Value / 2.42 / 2, DimFSQC_B.Value / 1.17)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Filter") = geomBody
            End If

            ''------Filter2------
            If (DimFSQC_C.Value * 2 > 0) Then
                'set matrix
                localTraslationVector = New Vector(0, 0, -DimFSQC_B.Value / 1.2)
                ' The narrower section has radius D/6 and length 2C, lowered by B/1.2 in local Z.
                localRotationVector = New Vector(0, +PI / 2, 0)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)
                localTransformationMatrix = globalFilter_LTM * localTransformationMatrix

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_D.Value / 3 / 2, DimFSQC_C.Value * 2)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Filter2") = geomBody
            End If

            ''------Filter3------
            If (DimFSQC_C.Value * 2 > 0) Then
                'set matrix
                localTraslationVector = New Vector(0, 0, -DimFSQC_B.Value / 1.2 - DimFSQC_C.Value * 2)
                ' Offset by a further -2C, Filter2's length, so it continues the stack below
                ' Filter2 with Filter's radius D/4.84.
                localRotationVector = New Vector(0, +PI / 2, 0)
                localTransformationMatrix = GetTransformationMatrix(localTraslationVector, localRotationVector)
                localTransformationMatrix = globalFilter_LTM * localTransformationMatrix

                oSymbolHelper.SetActiveMatrix(New Matrix4X4())

                geomBody = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimFSQC_D.Value / 2.42 / 2, DimFSQC_C.Value * 2)
                geomBody.Transform(localTransformationMatrix)
                SimplePhysical.Outputs("Filter3") = geomBody
            End If

#Region "Ports"

            ''------Global Translation-----
            localTraslationVector = New Vector(0, -DimFSQC_B.Value / 1.11, DimFSQC_C.Value * 1.2)
            localRotationVector = New Vector(-21 * PI / 180, 0, 0)
            globalAux_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Filter Translation------
            localTraslationVector = New Vector(0, -DimFSQC_C.Value * 10, DimFSQC_E.Value + DimFSQC_B.Value / 1.926 - DimFSQC_A.Value)
            localRotationVector = New Vector(-15 * PI / 180, 0, 0)
            globalFilter_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Global Translation-----
            localTraslationVector = New Vector(0, -DimFSQC_B.Value / 1.11, DimFSQC_C.Value * 1.2)
            localRotationVector = New Vector(-21 * PI / 180, 0, 0)
            globalAux_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Filter Translation------
            localTraslationVector = New Vector(0, -DimFSQC_C.Value * 10, DimFSQC_E.Value + DimFSQC_B.Value / 1.926 - DimFSQC_A.Value)
            localRotationVector = New Vector(-15 * PI / 180, 0, 0)
            globalFilter_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Global Translation-----
            localTraslationVector = New Vector(0, -DimFSQC_B.Value / 1.11, DimFSQC_C.Value * 1.2)
            localRotationVector = New Vector(-21 * PI / 180, 0, 0)
            globalAux_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Filter Translation------
            localTraslationVector = New Vector(0, -DimFSQC_C.Value * 10, DimFSQC_E.Value + DimFSQC_B.Value / 1.926 - DimFSQC_A.Value)
            localRotationVector = New Vector(-15 * PI / 180, 0, 0)
            globalFilter_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Global Translation-----
            localTraslationVector = New Vector(0, -DimFSQC_B.Value / 1.11, DimFSQC_C.Value * 1.2)
            localRotationVector = New Vector(-21 * PI / 180, 0, 0)
            globalAux_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Filter Translation------
            localTraslationVector = New Vector(0, -DimFSQC_C.Value * 10, DimFSQC_E.Value + DimFSQC_B.Value / 1.926 - DimFSQC_A.Value)
            localRotationVector = New Vector(-15 * PI / 180, 0, 0)
            globalFilter_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Global Translation-----
            localTraslationVector = New Vector(0, -DimFSQC_B.Value / 1.11, DimFSQC_C.Value * 1.2)
            localRotationVector = New Vector(-21 * PI / 180, 0, 0)
            globalAux_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Filter Translation------
            localTraslationVector = New Vector(0, -DimFSQC_C.Value * 10, DimFSQC_E.Value + DimFSQC_B.Value / 1.926 - DimFSQC_A.Value)
            localRotationVector = New Vector(-15 * PI / 180, 0, 0)
            globalFilter_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Global Translation-----
            localTraslationVector = New Vector(0, -DimFSQC_B.Value / 1.11, DimFSQC_C.Value * 1.2)
            localRotationVector = New Vector(-21 * PI / 180, 0, 0)
            globalAux_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Filter Translation------
            localTraslationVector = New Vector(0, -DimFSQC_C.Value * 10, DimFSQC_E.Value + DimFSQC_B.Value / 1.926 - DimFSQC_A.Value)
            localRotationVector = New Vector(-15 * PI / 180, 0, 0)
            globalFilter_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Global Translation-----
            localTraslationVector = New Vector(0, -DimFSQC_B.Value / 1.11, DimFSQC_C.Value * 1.2)
            localRotationVector = New Vector(-21 * PI / 180, 0, 0)
            globalAux_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

            ''------Filter Translation------
            localTraslationVector = New Vector(0, -DimFSQC_C.Value * 10, DimFSQC_E.Value + DimFSQC_B.Value / 1.926 - DimFSQC_A.Value)
            localRotationVector = New Vector(-15 * PI / 180, 0, 0)
            globalFilter_LTM = GetTransformationMatrix(localTraslationVector, localRotationVector)

#End Region

        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace, so the framework receives the failure unchanged.
            Throw
        End Try
    End Sub
#End Region

#Region "Evaluate Assembly"
    ''' <summary>
    ''' Sets _equipment first, because the cable port methods read it. Then, for each output not
    ''' deleted by the user, it either creates the output or re-evaluates it. It finishes by calling
    ''' the weight and CG hook.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            'Set the equipment
            _equipment = Occurrence

            'If the output is not deleted by the user, then either Create or Evaluate.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A missing output is created. An existing output is re-placed only when the user
                ' does not control its behaviour, so user-controlled outputs keep their own
                ' placement. In both cases the output can be deleted on its own exactly when the
                ' user controls it.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                'Check whether the output can be deleted independently.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            'If the output is not deleted by the user, then either Create or Evaluate.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                'Check whether the output can be deleted independently.
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If


            ' Runs after both outputs are settled. It receives the same occurrence that was stored
            ' in _equipment.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds a cable port with index 1 on the equipment and names it with the part number. It then
    ''' runs the same evaluate step used on later recomputes, so a new port and an updated port end
    ''' up placed identically.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim newCablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        newCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim busObj As BusinessObject = newCablePort
        EvaluateCablePort1(busObj)
        Return busObj
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort = businessObject
        ' The placement type is fixed on every evaluation, not only at creation.
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' X = 0 and Y = -H/2 match the hub's offsets. Z adds the hub length B/4 to the hub's
        ' centre height E/1.1/2. With the defaults Z = 0.098136 + 0.03175 = 0.129886.
        Dim loc As Vector = New Vector(0, -DimFSQC_H.Value / 2, DimFSQC_E.Value / 1.1 / 2 + DimFSQC_B.Value / 4)
        Dim ori As Vector = New Vector(0, PI / 2, 0)
        Dim localtransform As Matrix4X4 = CType(GetTransformationMatrix(loc, ori), Matrix4X4)
        ' The local placement is in symbol coordinates. Multiplying by the equipment matrix
        ' converts it to global coordinates, so the port follows the equipment when it is moved or
        ' rotated.
        Dim GlobalCoord As Matrix4X4 = _equipment.Matrix * localtransform
        port.Location = GlobalCoord.Origin
        port.NormalVector = GlobalCoord.XAxis
    End Sub

    ''' <summary>
    ''' The datum shape is created at the origin with no axis direction. It then goes through the
    ''' same evaluate step used on recomputes.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim datumPointPosition As New Position(0, 0, 0)
        ' The aspect is given as a numeric AspectID value, and False is passed as the final flag.
        Dim noorienationDatumShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), AxisDirection.None, datumPointPosition, False)
        Dim busObj As BusinessObject = noorienationDatumShape
        EvaluateDatumPoint1(busObj)
        Return busObj
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim CenterDatumPointShape As GenericShape = businessObject
        Dim centerpos As New Position(0, 0, 0)
        ' Pins the datum to the parent's origin on every evaluation. Any offset on the shape
        ' itself is replaced by (0, 0, 0) relative to the equipment.
        SetChildPositonRelativeToParent(CenterDatumPointShape, centerpos)
    End Sub

    ''' <summary>
    ''' Thin wrapper over Math.Atan. It returns an angle in radians between -PI/2 and PI/2, and
    ''' infinite inputs give exactly ±PI/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Atan(d)
    End Function

    'Incorrect CG location and Weight reported for equipments authored using Symbol Z
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region

End Class
