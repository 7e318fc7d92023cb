' Builds the physical shape and connection points of an equipment item from nine size inputs.
' ConstructOutputs draws boxes and cylinders into the Physical aspect. It builds each one near a
' local origin and moves it with a matrix from GetTransformationMatrix, and each sits behind a
' test that one of its sizes is positive. EvaluateAssembly creates or re-places a datum shape and
' two cable ports. It first caches the occurrence as equipment, because the port code reads that
' cached object for the part number and the placement matrix. Ports and shapes read the same
' inputs, so changing a size moves both together.
Imports System
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
<CacheOption(CType(4, CacheOptionType))>
<VariableOutputs>
<SymbolVersion("1.0.0.0")>
Public Class ENRThruFeedSingleG : Inherits EquipmentAssemblyDefinition : Implements ICustomWeightCG
    ''' <summary>
    ''' Set at the start of EvaluateAssembly and read by the cable port methods for the part number
    ''' and the equipment matrix; those methods must not run before it is assigned.
    ''' </summary>
    Private _equipment As Equipment
    ' Inputs
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' The numbers in these attributes serve as sample values in the worked examples below: BD
    ''' 0.00873125, BW 0.066675, H 0.12938125, HB 0.149225, HU 0.0127, L 0.174625, TH 0.17145, A
    ''' 0.0889.
    ''' </summary>
    <InputDouble(2, "DimENR_BD", "Bolt Diameter", 0.00873125)>
    Public DimENR_BD As InputDouble
    <InputDouble(3, "DimENR_BW", "Bolt Horizontal Distance", 0.066675)>
    Public DimENR_BW As InputDouble
    <InputDouble(4, "DimENR_H", "Enclosure Height", 0.12938125)>
    Public DimENR_H As InputDouble
    <InputDouble(5, "DimENR_HB", "Bolt Vertical Distance", 0.149225)>
    Public DimENR_HB As InputDouble
    <InputDouble(6, "DimENR_HU", "Hub Size", 0.0127)>
    Public DimENR_HU As InputDouble
    <InputDouble(7, "DimENR_L", "Enclosure Length", 0.174625)>
    Public DimENR_L As InputDouble
    ''' <summary>
    ''' Several parts use TH − H as the band split above and below the enclosure; with the sample
    ''' values it is 0.04206875, so each side gets 0.021034375.
    ''' </summary>
    <InputDouble(8, "DimENR_TH", "Total Height", 0.17145)>
    Public DimENR_TH As InputDouble
    <InputDouble(9, "DimENR_A", "A", 0.0889)>
    Public DimENR_A As InputDouble
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput


    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs stores shapes here by name only when their guard passes, so an occurrence
    ''' with a zero or negative size carries fewer named outputs.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    'Private variables used by the class
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' Builds a rotation plus translation from half-angle sines and cosines, reading
        ' eulerAngles.Y as yaw, Z as pitch and X as roll. The four products w, x, y, z form a unit
        ' quaternion whose terms fill the rotation block. The result is returned as Object, so
        ' every caller casts it back with CType.
        Dim sinYaw As Double = Math.Sin(eulerAngles.Y * (0.5))
        Dim cosYaw As Double = Math.Cos(eulerAngles.Y * (0.5))
        Dim sinPitch As Double = Math.Sin(eulerAngles.Z * (0.5))
        Dim cosPitch As Double = Math.Cos(eulerAngles.Z * (0.5))
        Dim sinRoll As Double = Math.Sin(eulerAngles.X * (0.5))
        Dim cosRoll As Double = Math.Cos(eulerAngles.X * (0.5))
        Dim cosYawXcosPitch As Double = cosYaw * cosPitch
        Dim sinYawXsinPitch As Double = sinYaw * sinPitch
        ' With all angles zero, w = x = y = 0 and z = 1, so slots 0, 5 and 10 become 1 and the
        ' rest of the block 0, giving a pure translation. With X = π/4, w ≈ 0.3827 and z ≈ 0.9239,
        ' giving slots 5 and 10 ≈ 0.7071, slot 6 ≈ 0.7071 and slot 9 ≈ −0.7071, a 45° turn about
        ' X.
        Dim w As Double = sinRoll * cosYawXcosPitch - cosRoll * sinYawXsinPitch
        Dim x As Double = cosRoll * sinYaw * cosPitch + sinRoll * cosYaw * sinPitch
        Dim y As Double = cosRoll * cosYaw * sinPitch - sinRoll * sinYaw * cosPitch
        Dim z As Double = cosRoll * cosYawXcosPitch + sinRoll * sinYawXsinPitch

        Dim matrix As New Matrix4X4()
        ' Slots 0–2, 4–6 and 8–10 form the rotation block. Example: eulerAngles (0, 0, π/2) gives
        ' y = z ≈ 0.7071 and w = x = 0, so slots 0–2 become (0, 1, 0), slots 4–6 (−1, 0, 0) and
        ' slots 8–10 (0, 0, 1). Input (0, π/2, 0) gives x = z ≈ 0.7071, so slots 0–2 become (0, 0,
        ' −1) and slots 8–10 (1, 0, 0).
        matrix.SetIndexValue(0, z * z + w * w - x * x - y * y)
        matrix.SetIndexValue(1, 2 * w * x + 2 * z * y)
        matrix.SetIndexValue(2, 2 * w * y - 2 * z * x)
        matrix.SetIndexValue(3, 0.0)

        matrix.SetIndexValue(4, 2 * w * x - 2 * z * y)
        matrix.SetIndexValue(5, z * z - w * w + x * x - y * y)
        matrix.SetIndexValue(6, 2 * x * y + 2 * z * w)
        matrix.SetIndexValue(7, 0.0)

        matrix.SetIndexValue(8, 2 * w * y + 2 * z * x)
        matrix.SetIndexValue(9, 2 * x * y - 2 * z * w)
        matrix.SetIndexValue(10, z * z - w * w - x * x + y * y)
        matrix.SetIndexValue(11, 0.0)

        ' Translation sits in slots 12–14 with slot 15 = 1 and slots 3, 7 and 11 zero, so a point
        ' is rotated about the local origin and then shifted by translation.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1.0)

        Return matrix
    End Function

    ''' <summary>
    ''' Flattens a PipePortDef into plain fields, copying each property in the constructor; NPD is
    ''' split into its Size and its Units.
    ''' </summary>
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
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only termination class 5 keeps FlangeProjection and SeatingDepth from the
            ' definition; any other class zeroes both, while the combined
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth fields are copied
            ' for every class.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0.0
                SeatingDepth = 0.0
            End If
            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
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

    ''' <summary>
    ''' Each block builds a profile or cylinder near the local origin with an identity active
    ''' matrix, then transforms it into place and stores it under a fixed output name. origin,
    ''' eulerAngles, transMatrix and surfaceBody are reused from block to block, so a block must set
    ''' each of them before using it.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' Enclosure
            Dim symbolHelper As New SymbolGeometryHelper
            Dim origin As Vector
            Dim eulerAngles As Vector
            Dim transMatrix As Matrix4X4
            Dim surfaceBody As Geometry3d

            'BT
            transMatrix = New Matrix4X4()
            Dim matrixForBodyToSupport As Matrix4X4 = New Matrix4X4()

            ' Zero or negative A skips the enclosure, leaving no "Body" output.
            If CBool(0 < DimENR_A.Value) Then

            ' Sample values: L/2.5 = 0.06985, so the shift is (−0.04445, −0.034925, 0); this
            ' centres the box on X and puts its Y span at −0.06985 to 0.
            origin = New Vector(-DimENR_A.Value / 2, -(DimENR_L.Value / 2.5 / 2), 0)
            eulerAngles = New Vector(0.0, 0.0, 0.0)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())
            Dim linestringline As Collection(Of Ingr.SP3D.Common.Middle.Position) = New Collection(Of Ingr.SP3D.Common.Middle.Position)()
            ' The closed rectangle lies in the YZ plane at x = 0, L/2.5 wide in Y and H tall in Z,
            ' centred on the local origin; the fifth point repeats the first to close it.
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 2.5) / 2), -DimENR_H.Value / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimENR_L.Value / 2.5 / 2), -DimENR_H.Value / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (DimENR_L.Value / 2.5 / 2), DimENR_H.Value / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 2.5) / 2), DimENR_H.Value / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 2.5) / 2), -DimENR_H.Value / 2, False))

            ' Sweeps the rectangle along +X by A; the True argument asks for a capped solid rather
            ' than an open tube.
            surfaceBody = New Projection3d(New LineString3d(linestringline), New Vector(1, 0, 0), DimENR_A.Value, True)

            surfaceBody.Transform(transMatrix)

            SimplePhysical.Outputs("Body") = surfaceBody

            End If

            'SK
            If CBool(DimENR_L.Value / 24 > 0) Then

            ' Bolt and Bolt2 sit at diagonally opposite corners, (−BW/2, −HB/2) and (+BW/2, +HB/2)
            ' in X and Z, both L/24 back in Y and turned a quarter turn about Z; sample length
            ' L/24 ≈ 0.0072760.
            origin = New Vector(-DimENR_BW.Value / 2, -(DimENR_L.Value / 24), -DimENR_HB.Value / 2)
            eulerAngles = New Vector(0.0, 0.0, 0.5 * Math.PI)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())

            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, DimENR_BD.Value / 2, DimENR_L.Value / 24)

            surfaceBody.Transform(transMatrix)

            SimplePhysical.Outputs("Bolt") = surfaceBody

            End If

            If CBool(DimENR_L.Value / 24 > 0) Then

            origin = New Vector(DimENR_BW.Value / 2, -(DimENR_L.Value / 24), DimENR_HB.Value / 2)
            eulerAngles = New Vector(0.0, 0.0, 0.5 * Math.PI)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())

            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, DimENR_BD.Value / 2, DimENR_L.Value / 24)

            surfaceBody.Transform(transMatrix)

            SimplePhysical.Outputs("Bolt2") = surfaceBody

            End If

            'BH

            If CBool(DimENR_L.Value / 32 > 0) Then

            ' Bolt3 to Bolt6 take the four sign combinations of ±BW/2 in X and ±H/2.4 in Z. Each
            ' is 1.2 × BD across and L/32 long, with its origin L/32 behind the face at y =
            ' −L/2.5. Sample values: y ≈ −0.0753070 and z ≈ ±0.0539089, inside the enclosure's H/2
            ' = 0.0646906.
            origin = New Vector((DimENR_BW.Value / 2), (-DimENR_L.Value / 2.5 - (DimENR_L.Value / 32)), (DimENR_H.Value / 2.4))
            eulerAngles = New Vector(0.0, 0.0, 0.5 * Math.PI)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())

            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_L.Value / 32)

            surfaceBody.Transform(transMatrix)

            SimplePhysical.Outputs("Bolt3") = surfaceBody

            End If


            If CBool(DimENR_L.Value / 32 > 0) Then
            origin = New Vector((-DimENR_BW.Value / 2), (-DimENR_L.Value / 2.5 - (DimENR_L.Value / 32)), (DimENR_H.Value / 2.4))
            eulerAngles = New Vector(0.0, 0.0, 0.5 * Math.PI)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())

            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_L.Value / 32)

            surfaceBody.Transform(transMatrix)

            SimplePhysical.Outputs("Bolt4") = surfaceBody

            End If


            If CBool(DimENR_L.Value / 32 > 0) Then
            origin = New Vector((-DimENR_BW.Value / 2), (-DimENR_L.Value / 2.5 - (DimENR_L.Value / 32)), (-DimENR_H.Value / 2.4))
            eulerAngles = New Vector(0.0, 0.0, 0.5 * Math.PI)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())

            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_L.Value / 32)

            surfaceBody.Transform(transMatrix)

            SimplePhysical.Outputs("Bolt5") = surfaceBody

            End If


            If CBool(DimENR_L.Value / 32 > 0) Then
            origin = New Vector((DimENR_BW.Value / 2), (-DimENR_L.Value / 2.5 - (DimENR_L.Value / 32)), (-DimENR_H.Value / 2.4))
            eulerAngles = New Vector(0.0, 0.0, 0.5 * Math.PI)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())

            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_L.Value / 32)
            surfaceBody.Transform(transMatrix)

            SimplePhysical.Outputs("Bolt6") = surfaceBody
            End If


            'BP
            If CBool((DimENR_A.Value / 2) > 0) Then
            ' Simplifies to z = H/2 + (TH − H)/4; sample 0.0752078. The profile spans ±(TH − H)/4
            ' about this point, so the plate fills z from H/2 (0.0646906) to TH/2 (0.085725), x
            ' from 0 to A/2, and y from −L/32 to 0. The guard tests only A.
            origin = New Vector(0, (-(DimENR_L.Value / 32) / 2), (((-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2) - (DimENR_H.Value / 2)) - ((DimENR_TH.Value - DimENR_H.Value) / 2)) + (DimENR_TH.Value))
            eulerAngles = New Vector(0.0, 0.0, 0.0)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())
            Dim linestringline As Collection(Of Ingr.SP3D.Common.Middle.Position) = New Collection(Of Ingr.SP3D.Common.Middle.Position)()
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 32) / 2), (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimENR_L.Value / 32) / 2), (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimENR_L.Value / 32) / 2), ((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 32) / 2), ((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 32) / 2), (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))

            surfaceBody = New Projection3d(New LineString3d(linestringline), New Vector(1, 0, 0), (DimENR_A.Value / 2), True)

            surfaceBody.Transform(transMatrix)
            SimplePhysical.Outputs("BoltPlacement") = surfaceBody


            End If


            If CBool((DimENR_A.Value / 2) > 0) Then
            ' Mirror of BoltPlacement: z simplifies to −(H/2 + (TH − H)/4), so this plate fills z
            ' from −TH/2 to −H/2, and the origin at x = −A/2 puts its A/2 sweep across x from −A/2
            ' to 0.
            origin = New Vector(-DimENR_A.Value / 2, (-(DimENR_L.Value / 32) / 2), ((((DimENR_TH.Value - DimENR_H.Value) / 2) / 2) + (DimENR_H.Value / 2)) + ((DimENR_TH.Value - DimENR_H.Value) / 2) - (DimENR_TH.Value))

            eulerAngles = New Vector(0.0, 0.0, 0.0)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())
            Dim linestringline As Collection(Of Ingr.SP3D.Common.Middle.Position) = New Collection(Of Ingr.SP3D.Common.Middle.Position)()
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 32) / 2), (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimENR_L.Value / 32) / 2), (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimENR_L.Value / 32) / 2), ((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 32) / 2), ((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 32) / 2), (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))

            surfaceBody = New Projection3d(New LineString3d(linestringline), New Vector(1, 0, 0), (DimENR_A.Value / 2), True)

            surfaceBody.Transform(transMatrix)
            SimplePhysical.Outputs("BoltPlacement2") = surfaceBody



            End If


            'FH

            If CBool((DimENR_TH.Value - DimENR_H.Value + DimENR_H.Value) > 0) Then
            ' TH − H + H equals TH, so the guard is TH > 0 and the cylinder is TH long with radius
            ' HU/2. Sample values put its origin at (0, −0.00635, 0.085725), turned a quarter turn
            ' about Y. The cable ports use the same y offset and rotation at z = −TH/2 and +TH/2.
            origin = New Vector(0, -DimENR_HU.Value / 2, (DimENR_TH.Value - DimENR_H.Value + DimENR_H.Value) / 2)
            eulerAngles = New Vector(0.0, 0.5 * Math.PI, 0.0)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())
            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, DimENR_HU.Value / 2, DimENR_TH.Value - DimENR_H.Value + DimENR_H.Value)
            surfaceBody.Transform(transMatrix)

            SimplePhysical.Outputs("Filter") = surfaceBody

            End If

            'SL

            If CBool((DimENR_A.Value / 1.3) > 0) Then
            ' Support is L/7.2 deep, H/1.5 tall and A/1.3 wide, centred on X and Z. With the
            ' sample values it spans y from about −0.0941 to −0.06985, directly behind the
            ' enclosure face at −L/2.5.
            origin = New Vector(-(DimENR_A.Value / 1.3) / 2, (-(DimENR_L.Value / 7.2) / 2 - (DimENR_L.Value / 2.5)), 0)

            eulerAngles = New Vector(0.0, 0.0, 0.0)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            symbolHelper.SetActiveMatrix(New Matrix4X4())
            Dim linestringline As Collection(Of Ingr.SP3D.Common.Middle.Position) = New Collection(Of Ingr.SP3D.Common.Middle.Position)()
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 7.2) / 2), (-(DimENR_H.Value / 1.5) / 2), False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimENR_L.Value / 7.2) / 2), (-(DimENR_H.Value / 1.5) / 2), False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimENR_L.Value / 7.2) / 2), (DimENR_H.Value / 1.5) / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 7.2) / 2), (DimENR_H.Value / 1.5) / 2, False))
            linestringline.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimENR_L.Value / 7.2) / 2), (-(DimENR_H.Value / 1.5) / 2), False))

            surfaceBody = New Projection3d(New LineString3d(linestringline), New Vector(1, 0, 0), (DimENR_A.Value / 1.3), True)

            surfaceBody.Transform(transMatrix)
            SimplePhysical.Outputs("Support") = surfaceBody

            End If

            'HG
            Dim originY As Double = DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value
            Dim roll As Double = 45 * Math.PI / 180
            origin = New Vector(0, originY, (DimENR_A.Value / 1.2) / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            ' The angle goes into X, which GetTransformationMatrix reads as roll,
            ' so this frame is turned 45 degrees about X.
            eulerAngles = New Vector(roll, 0, 0) '(x,y,z)
            matrixForBodyToSupport = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)


            If CBool((DimENR_HB.Value / 2.025) > 0) Then
            origin = New Vector(0, (DimENR_HB.Value / 4), 0)
            eulerAngles = New Vector(0.0, 0.0, 0.5 * Math.PI)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            ' Composes each part's local offset and rotation with the shared 45° frame, in the
            ' same order the ports use with the equipment matrix, so moving the shared frame moves
            ' all three parts together.
            transMatrix = matrixForBodyToSupport * transMatrix

            symbolHelper.SetActiveMatrix(New Matrix4X4())
            ' Sample values: radius A/2.6 ≈ 0.0341923 and length HB/2.025 ≈ 0.0736914, with the
            ' local origin HB/4 along Y.
            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, (DimENR_A.Value / 1.3) / 2, DimENR_HB.Value / 2.025)

            surfaceBody.Transform(transMatrix)
            SimplePhysical.Outputs("Body2") = surfaceBody

            End If

            If CBool((DimENR_HB.Value / 4) > 0) Then
            origin = New Vector(0, 0, 0)
            eulerAngles = New Vector(0.0, 0.0, 0.5 * Math.PI)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            transMatrix = matrixForBodyToSupport * transMatrix


            symbolHelper.SetActiveMatrix(New Matrix4X4())
            ' Cap is wider than Body2 (A/2.4 ≈ 0.0370417 against A/2.6 ≈ 0.0341923 in radius) and
            ' HB/4 ≈ 0.0373063 long, placed at the shared frame's origin.
            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, (DimENR_A.Value / 1.2) / 2, DimENR_HB.Value / 4)
            surfaceBody.Transform(transMatrix)
            SimplePhysical.Outputs("Cap") = surfaceBody

            End If


            If CBool(((DimENR_A.Value / 1.2) / 2) > 0) Then
            ' The z offset is Body2's radius plus the hinge radius, so the hinge lies against
            ' Body2's side; sample z ≈ 0.0341923 + 0.0043656 = 0.0385579. The x offset −A/4.8 is
            ' half the hinge length A/2.4.
            origin = New Vector(-((DimENR_A.Value / 1.2) / 2) / 2, ((DimENR_HB.Value / 4)), ((DimENR_A.Value / 1.3 / 2) + (DimENR_BD.Value / 2)))
            eulerAngles = New Vector(0.0, 0.0, 0.0)
            transMatrix = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
            transMatrix = matrixForBodyToSupport * transMatrix

            symbolHelper.SetActiveMatrix(New Matrix4X4())
            surfaceBody = symbolHelper.CreateCylinder(occurrenceConnection, DimENR_BD.Value / 2, (DimENR_A.Value / 1.2) / 2)
            surfaceBody.Transform(transMatrix)
            SimplePhysical.Outputs("Hinge") = surfaceBody


            End If


            originY = DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value
            roll = 45 * Math.PI / 180
            origin = New Vector(0, originY, (DimENR_A.Value / 1.2) / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(roll, 0, 0) '(x,y,z)
            matrixForBodyToSupport = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)

            originY = DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value
            roll = 45 * Math.PI / 180
            origin = New Vector(0, originY, (DimENR_A.Value / 1.2) / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(roll, 0, 0) '(x,y,z)
            matrixForBodyToSupport = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)

            originY = DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value
            roll = 45 * Math.PI / 180
            origin = New Vector(0, originY, (DimENR_A.Value / 1.2) / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(roll, 0, 0) '(x,y,z)
            matrixForBodyToSupport = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)

            originY = DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value
            roll = 45 * Math.PI / 180
            origin = New Vector(0, originY, (DimENR_A.Value / 1.2) / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(roll, 0, 0) '(x,y,z)
            matrixForBodyToSupport = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)

            originY = DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value
            roll = 45 * Math.PI / 180
            origin = New Vector(0, originY, (DimENR_A.Value / 1.2) / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(roll, 0, 0) '(x,y,z)
            matrixForBodyToSupport = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)

            originY = DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value
            roll = 45 * Math.PI / 180
            origin = New Vector(0, originY, (DimENR_A.Value / 1.2) / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(roll, 0, 0) '(x,y,z)
            matrixForBodyToSupport = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)

        Catch ex As Exception
            ' Rethrowing without an argument keeps the original stack trace, so a geometry failure
            ' reaches the caller unchanged.
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Handles the datum shape and both cable ports in the same way: skip if the user deleted it,
    ''' create if absent, otherwise re-place it unless the user has taken control of its behaviour.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must come first, because CreateCablePort1/2 and EvaluateCablePort1/2 read
            ' _equipment.Part and _equipment.Matrix.
            _equipment = DirectCast(Occurrence, Equipment)

            ' Create or Update DatumPoint1
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A new output is placed inside its Create method, so only existing outputs need
                ' the separate Evaluate call; a user-controlled output is left where the user put
                ' it.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If

                ' Advertise whether this output is deletable by the user.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Create or Update CablePort1
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If

                ' Advertise whether this output is deletable by the user.
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Create or Update CablePort2
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If

                ' Advertise whether this output is deletable by the user.
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' CablePort1 creation
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' Port number 1 here and 2 in CreateCablePort2 tell the two ports apart on the same part.
        Dim newPort = New CablePort(_equipment.Part.PartNumber,
                                    1,
                                    _equipment, False)
        newPort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = newPort

        ' Placing the port before returning means a fresh port and a re-evaluated one go through
        ' the same placement code.
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function


    ''' <summary>
    ''' CablePort1 evaluation
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Sample values: (0, −0.00635, −0.085725), since H/2 + (TH − H)/2 equals TH/2. This is the
        ' bottom end of the Filter cylinder's span; CablePort2 uses +TH/2.
        Dim origin = New Vector(0, (-DimENR_HU.Value / 2), (-DimENR_H.Value / 2) - (DimENR_TH.Value - DimENR_H.Value) / 2)
        Dim eulerAngles = New Vector(0, 0.5 * Math.PI, 0)
        Dim transMatrix As Matrix4X4
        Dim relativeMatrix As Matrix4X4 = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
        ' The local frame is composed with the equipment's matrix, so the location and normal are
        ' global and follow the equipment when it moves or turns.
        transMatrix = _equipment.Matrix * relativeMatrix
        port.Location = transMatrix.Origin
        ' With the quarter turn about Y, slots 0–2 of the local matrix are (0, 0, −1) before the
        ' equipment matrix is applied.
        port.NormalVector = transMatrix.XAxis
    End Sub


    ''' <summary>
    ''' CablePort2 creation
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim newPort = New CablePort(_equipment.Part.PartNumber,
                                    2,
                                    _equipment, False)
        newPort.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As BusinessObject = newPort

        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Mirror of EvaluateCablePort1 with the z sign flipped, placing this port at z = +TH/2 (sample
    ''' 0.085725) with the same rotation.
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim port = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim origin = New Vector(0, (-DimENR_HU.Value / 2), (DimENR_H.Value / 2) + (DimENR_TH.Value - DimENR_H.Value) / 2)
        Dim eulerAngles = New Vector(0, 0.5 * Math.PI, 0)
        Dim transMatrix As Matrix4X4
        Dim relativeMatrix As Matrix4X4 = CType(GetTransformationMatrix(origin, eulerAngles), Matrix4X4)
        transMatrix = _equipment.Matrix * relativeMatrix
        port.Location = transMatrix.Origin
        port.NormalVector = transMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Method to create the shape to define equipment frames.
    ''' Also positioned based on the parameters.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        ' Establish the coordinates of the origin in the equipment coordinate system.
        Dim geomPosition As New Position(0, 0, 0)

        ' The datum is made at the equipment origin and then placed again by EvaluateDatumPoint1,
        ' so creation and update share the same positioning.
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), geomPosition, False)
        Dim businessObject As BusinessObject = shape

        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function


    ''' <summary>
    ''' Method to update the shape to define equipment frames.
    ''' Also positioned based on the parameters.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPoint As GenericShape = DirectCast(businessObject, GenericShape)

        Dim geomPosition As New Position(0, 0, 0)
        ' Re-applies the origin relative to the parent on every evaluation, so the datum stays at
        ' the equipment origin after the equipment moves.
        SetChildPositonRelativeToParent(datumPoint, geomPosition)
    End Sub

    Private Function ArcTan(ByVal d As Double) As Double
        ' Returns radians in the open range (−π/2, π/2).
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG; EvaluateAssembly calls it with the occurrence after all outputs
    ''' are handled.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
