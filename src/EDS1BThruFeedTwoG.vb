' Builds a parametric equipment symbol: ConstructOutputs turns thirteen dimension inputs into a
' body box, a hub cylinder, mount boxes, bolts and two stacked surface covers, and
' EvaluateAssembly creates or refreshes one datum point and two cable ports. Each solid and each
' port is built at the origin and then moved by a 4x4 matrix from GetTransformationMatrix, which
' combines a translation and Euler angles. The cable ports reuse the hub cylinder's offset and
' turn, and are then multiplied by the equipment's matrix so they follow the placed equipment.
' EvaluateAssembly must set _equipment before any port is created or evaluated, because the port
' methods read its part number and matrix. Outputs the user deleted are skipped, and outputs the
' user controls are not re-evaluated.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

<SymbolVersion("1.0.0.0")> _
<CacheOption(CacheOptionType.NonCached)> _
<VariableOutputs()> _
Public Class EDS1BThruFeedTwoG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Set from the occurrence at the start of each EvaluateAssembly call. CreateCablePort1/2 read
    ''' its part number and both port evaluators read its matrix, so they can only run after that
    ''' assignment.
    ''' </summary>
    Private _equipment As Equipment
    ''' <summary>
    ''' The first attribute argument is the input's position: the catalog part is input 1 and the
    ''' thirteen dimensions are inputs 2 through 14. The last argument of each InputDouble is its
    ''' default value.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble
    ''' <summary>
    ''' DimDep is the full depth and DimInDep the inner part of it. Their difference, 0.009525 with
    ''' the defaults (0.0777875 − 0.0682625), is where the body box starts, and x = −DimDep is where
    ''' the surface covers begin.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> Public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> Public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> Public DimHubDist As InputDouble
    ''' <summary>
    ''' DimHubH is used three ways: doubled and added to DimLen for the hub cylinder length and the
    ''' cable port offsets, added to DimLen/2 to place the mount boxes, and scaled by 1.25 as the
    ''' mount box extrusion.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble
    ''' <summary>
    ''' DimSThk is split into layers for each surface cover: two boxes, each a quarter of it, and a
    ''' cylinder, half of it, stacked outward from x = −DimDep.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)> Public DimSThk As InputDouble
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)> Public DimWid As InputDouble
    ''' <summary>
    ''' Output indices 1–3 are the outputs EvaluateAssembly fills. The datum shape's properties are
    ''' hidden and read-only in the tab, and the orientation properties of both ports are read-only.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.HideAndMakeReadOnlyInTab)> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> Public CablePort2 As AssemblyOutput
    
    ''' <summary>
    ''' ConstructOutputs stores each solid it builds by name in this aspect's Outputs collection.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition
    
    ''' <summary>
    ''' Flat copy of a PipePortDef's end, flange, liner, size, rating and schedule values, taken
    ''' once in the constructor.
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
            ' FlangeProjection and SeatingDepth take the definition's values only when
            ' TerminationClass is 5, and any other class sets both to 0.
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth keep the raw values
            ' either way.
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
            ' NPD keeps only the numeric size; its unit goes to NPDUnitType, so the two must be
            ' read together.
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
    ''' Builds a 4x4 placement from a translation and from Euler angles in radians. The half-angle
    ''' sines and cosines form a unit quaternion (w, x, y, z), which is expanded into rotation
    ''' entries at indices 0–2, 4–6 and 8–10, with the translation at 12–14 and 1 at 15. Example:
    ''' angles (0, π, 0) give s2 = 1 and c2 = 0, so w = y = z = 0 and x = 1, which yields diagonal
    ''' entries −1, 1, −1. X and Z are reversed and Y is kept.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim s2 As Double = Math.Sin(eulerAngles.Y / 2)
        Dim c2 As Double = Math.Cos(eulerAngles.Y / 2)
        Dim s3 As Double = Math.Sin(eulerAngles.Z / 2)
        Dim c3 As Double = Math.Cos(eulerAngles.Z / 2)
        Dim s1 As Double = Math.Sin(eulerAngles.X / 2)
        Dim c1 As Double = Math.Cos(eulerAngles.X / 2)
        ' With angles (0, π/2, 0), s2 = c2 ≈ 0.7071 and s1 = s3 = 0, so w = y = 0 and x = z ≈
        ' 0.7071. The axis entries then come out as (0, 0, −1), (0, 1, 0) and (1, 0, 0). This is
        ' the 90° turn about Y used for the hub, the mount boxes and the cable ports: local +X
        ' maps to −Z and local +Z maps to +X.
        Dim c2c3 As Double = c2 * c3
        Dim s2s3 As Double = s2 * s3
        Dim w As Double = s1 * c2c3 - c1 * s2s3
        Dim x As Double = c1 * s2 * c3 + s1 * c2 * s3
        Dim y As Double = c1 * c2 * s3 - s1 * s2 * c3
        Dim z As Double = c1 * c2c3 + s1 * s2s3

        Dim transformationMatrix As New Matrix4X4
        transformationMatrix.SetIndexValue(0, z * z + w * w - x * x - y * y)
        transformationMatrix.SetIndexValue(1, 2 * (w * x + z * y))
        transformationMatrix.SetIndexValue(2, 2 * (w * y - z * x))
        ' Entries 3, 7 and 11 stay 0 and entry 15 is 1, so the result is a plain affine transform
        ' with no projective part.
        transformationMatrix.SetIndexValue(3, 0)
        transformationMatrix.SetIndexValue(4, 2 * (w * x - z * y))
        transformationMatrix.SetIndexValue(5, z * z - w * w + x * x - y * y)
        transformationMatrix.SetIndexValue(6, 2 * (x * y + z * w))
        transformationMatrix.SetIndexValue(7, 0)
        transformationMatrix.SetIndexValue(8, 2 * (w * y + z * x))
        transformationMatrix.SetIndexValue(9, 2 * (x * y - z * w))
        transformationMatrix.SetIndexValue(10, z * z - w * w - x * x + y * y)
        transformationMatrix.SetIndexValue(11, 0)
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(15, 1)

        Return transformationMatrix
    End Function
     
    ''' <summary>
    ''' Rebuilds each solid from the current inputs. Each piece follows the same steps: guard
    ''' against a zero or negative size, build a placement matrix, reset the helper's active matrix,
    ''' build the shape at the origin, transform it, and store it under a fixed name. When a guard
    ''' fails, no item is stored under that name on that pass.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            'Construct simple representation secondary ports
            'Construct simple representation symbols
            'Enclosure Body
            Dim symbolGeometryHelper As New SymbolGeometryHelper
            ' symbolTranslation, symbolEulerAngles and symbolMatrix are reassigned before each
            ' piece, so a piece never inherits the previous piece's placement.
            Dim symbolTranslation As Vector
            Dim symbolEulerAngles As Vector
            Dim symbolMatrix As New Matrix4X4 'No Translation or Rotation
            Dim mountMatrix As New Matrix4X4 'No Translation or Rotation
            Dim surfaceMatrix As New Matrix4X4 'No Translation or Rotation
            Dim surface2Matrix As New Matrix4X4 'No Translation or Rotation
            ' Each variable holds the last solid of its kind built so far. Its value is handed to
            ' the aspect's Outputs before the variable is reused.
            Dim bodyOutput As Projection3d
            Dim hubAndMountOutput As Projection3d
            Dim boltOutput As Projection3d
            ' Simplifies to DimInDep > 0, and the extrusion length on the Projection3d line is
            ' likewise just DimInDep.
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                ' The body starts at x = −(DimDep − DimInDep), and the 180° turn about Y makes its
                ' +X extrusion run toward −X. With the defaults it spans x = −0.009525 to
                ' −0.0777875.
                symbolTranslation = New Vector(0 - (DimDep.Value - DimInDep.Value), 0, 0)
                symbolEulerAngles = New Vector(0, 180 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)

                ' The active matrix is reset to one with no translation or rotation before each
                ' shape, so all placement comes from the Transform call that follows.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim controlPoints As New System.Collections.ObjectModel.Collection(Of Position)
                ' Closed rectangle in the local YZ plane, centred on the origin, DimWid across Y
                ' and DimLen along Z. The fifth point repeats the first to close the loop.
                controlPoints.Add(New Position(0, 0 - (DimWid.Value / 2), 0 - (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (DimWid.Value / 2), 0 - (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (DimWid.Value / 2), 0 + (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (DimWid.Value / 2), 0 + (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (DimWid.Value / 2), 0 - (DimLen.Value / 2)))
                bodyOutput = New Projection3d(New LineString3d(controlPoints), New Vector(1.0, 0.0, 0.0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)

                bodyOutput.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("BodyBox1") = bodyOutput
            End If

            ' With the defaults, the hub length is 0.12938125 + 2 × 0.0206375 = 0.17065625, so it
            ' reaches DimHubH past each end of the enclosure length.
            If DimLen.Value + (2 * DimHubH.Value) > 0 Then
                ' Placed at x = −DimHubDist and at z = +half the hub length (0.085328125 by
                ' default). The 90° turn maps local +X to −Z, so a cylinder built along local +X
                ' runs back through the enclosure to z = −0.085328125. EvaluateCablePort1 uses the
                ' same translation and angles, so both must change together.
                symbolTranslation = New Vector(0 - DimHubDist.Value, 0, (DimLen.Value + (2 * DimHubH.Value)) / 2)
                symbolEulerAngles = New Vector(0, 90 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius is 1.25 × DimHubD / 2, which is 0.0079375 with the defaults, so the
                ' drawn hub is a quarter wider than the hub diameter input.
                hubAndMountOutput = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimHubD.Value * 1.25) / 2), DimLen.Value + (2 * DimHubH.Value))

                hubAndMountOutput.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("HubCylinder1") = hubAndMountOutput
            End If

            ' Zero angles give w = x = y = 0 and z = 1 in GetTransformationMatrix, so the diagonal
            ' is 1, 1, 1 and the offset is zero.
            symbolTranslation = New Vector(0, 0, 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            mountMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            ' Both bolts need a positive mount thickness, because it is their cylinder length.
            If DimMThk.Value > 0 Then
                ' Bolt1 sits at (0, DimBoltH, DimBoltV/2), which is (0, 0.0333375, 0.0746125) by
                ' default. Bolt2 sits at the negated point, so the pair lies on a diagonal through
                ' the centre.
                symbolTranslation = New Vector(0, DimBoltH.Value, (DimBoltV.Value) / 2)
                symbolEulerAngles = New Vector(0, 180 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                ' mountMatrix is identity here (zero translation and angles), so this product
                ' leaves the bolt placement unchanged. A change to mountMatrix moves the bolts and
                ' mount boxes together.
                symbolMatrix = mountMatrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius is DimBoltDia/2 (0.004365625 by default) and the length is DimMThk;
                ' the 180° turn in symbolMatrix reverses local X and Z.
                boltOutput = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                boltOutput.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("Bolt1") = boltOutput
            End If
            If DimMThk.Value > 0 Then
                symbolTranslation = New Vector(0, 0 - DimBoltH.Value, 0 - (DimBoltV.Value) / 2)
                symbolEulerAngles = New Vector(0, 180 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                symbolMatrix = mountMatrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                boltOutput = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                boltOutput.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("Bolt2") = boltOutput
            End If
            ' Equivalent to DimHubH > 0, since the extrusion length is 1.25 × DimHubH.
            If DimHubH.Value * 1.25 > 0 Then
                ' MountBox1 sits at the +Z hub end: x = −DimMThk/2, y = DimSW/4 − 1.25·DimHubD/4
                ' (0.01825625 by default) and z = DimLen/2 + DimHubH (0.085328125 by default).
                ' MountBox2 uses the negated y and z with a −90° turn, so the two boxes mirror
                ' each other through the centre.
                symbolTranslation = New Vector(0 - (DimMThk.Value / 2), (DimSW.Value / 4) - (((DimHubD.Value * 1.25) / 4)), (DimLen.Value / 2) + DimHubH.Value)
                symbolEulerAngles = New Vector(0, 90 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                symbolMatrix = mountMatrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim controlPoints As New System.Collections.ObjectModel.Collection(Of Position)
                ' The profile's half-width along Y is (DimSW/2 + 1.25·DimHubD/2)/2, which is
                ' 0.02619375 by default, and its half-height along Z is DimMThk/2. The turn maps
                ' local Z to +X, so with the −DimMThk/2 offset the box covers x from −DimMThk to
                ' 0.
                controlPoints.Add(New Position(0, 0 - (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 - (DimMThk.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 - (DimMThk.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 + (DimMThk.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 + (DimMThk.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 - (DimMThk.Value / 2)))
                ' Extruded 1.25 × DimHubH (0.025796875 by default) along local X. The 90° turn
                ' maps that to −Z, so the box runs back from the hub end toward the enclosure.
                hubAndMountOutput = New Projection3d(New LineString3d(controlPoints), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                hubAndMountOutput.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("MountBox1") = hubAndMountOutput
            End If
            If DimHubH.Value * 1.25 > 0 Then
                ' Mirror of MountBox1: the y and z offsets are negated, and the −90° turn maps
                ' local Z to −X and local X to +Z. This box also covers x from −DimMThk to 0, and
                ' it extrudes from the −Z hub end toward the centre.
                symbolTranslation = New Vector(0 - (DimMThk.Value / 2), 0 - (DimSW.Value / 4) + (((DimHubD.Value * 1.25) / 4)), 0 - (DimLen.Value / 2) - DimHubH.Value)
                symbolEulerAngles = New Vector(0, -90 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                symbolMatrix = mountMatrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim controlPoints As New System.Collections.ObjectModel.Collection(Of Position)
                controlPoints.Add(New Position(0, 0 - (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 - (DimMThk.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 - (DimMThk.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 + (DimMThk.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 + (DimMThk.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), 0 - (DimMThk.Value / 2)))
                hubAndMountOutput = New Projection3d(New LineString3d(controlPoints), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                hubAndMountOutput.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("MountBox2") = hubAndMountOutput
            End If

            'Surface Cover 1
            Dim surfaceOutput As Projection3d
            ' surfaceMatrix shifts along Y by (DimWid − DimSW)/2, which is 0.04683125 by default.
            ' This puts cover 1's +Y edge at DimWid/2, level with the body's, and surface2Matrix
            ' shifts cover 2 by the negated amount. Every rotation here is about Y and leaves Y
            ' unchanged, so the product with symbolMatrix gives the same result in either order.
            symbolTranslation = New Vector(0, 0 - (DimSW.Value / 2) + (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surfaceMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)

            ' Equivalent to DimSThk > 0; the same holds for the 0.5 guards further down.
            If DimSThk.Value * 0.25 > 0 Then
                ' The first layer starts at the body's outer face, x = −DimDep, and the 180° turn
                ' makes it extend a quarter of DimSThk further out: −0.0777875 to −0.09525 with
                ' the defaults.
                symbolTranslation = New Vector(0 - DimDep.Value, 0, 0)
                symbolEulerAngles = New Vector(0, 180 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                symbolMatrix = surfaceMatrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim controlPoints As New System.Collections.ObjectModel.Collection(Of Position)
                controlPoints.Add(New Position(0, 0 - (DimSW.Value / 2), 0 - (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (DimSW.Value / 2), 0 - (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (DimSW.Value / 2), 0 + (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (DimSW.Value / 2), 0 + (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (DimSW.Value / 2), 0 - (DimLen.Value / 2)))
                ' A full DimSW by DimLen face, a quarter of DimSThk (0.0174625 by default) thick.
                surfaceOutput = New Projection3d(New LineString3d(controlPoints), New Vector(1.0, 0.0, 0.0), DimSThk.Value * (1 / 4), True)
                surfaceOutput.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("SurfaceCoverBox1") = surfaceOutput
            End If
            If DimSThk.Value * 0.25 > 0 Then
                ' The second layer starts where the first ends, at −DimDep − DimSThk/4, and
                ' reaches −DimDep − DimSThk/2, which is −0.1127125 by default.
                symbolTranslation = New Vector(0 - DimDep.Value - (DimSThk.Value * (1 / 4)), 0, 0)
                symbolEulerAngles = New Vector(0, 180 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                symbolMatrix = surfaceMatrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim controlPoints As New System.Collections.ObjectModel.Collection(Of Position)
                ' The profile is 70% of the cover's width and length, so this layer steps in from
                ' the first.
                controlPoints.Add(New Position(0, 0 - ((DimSW.Value * 0.7) / 2), 0 - ((DimLen.Value * 0.7) / 2)))
                controlPoints.Add(New Position(0, 0 + ((DimSW.Value * 0.7) / 2), 0 - ((DimLen.Value * 0.7) / 2)))
                controlPoints.Add(New Position(0, 0 + ((DimSW.Value * 0.7) / 2), 0 + ((DimLen.Value * 0.7) / 2)))
                controlPoints.Add(New Position(0, 0 - ((DimSW.Value * 0.7) / 2), 0 + ((DimLen.Value * 0.7) / 2)))
                controlPoints.Add(New Position(0, 0 - ((DimSW.Value * 0.7) / 2), 0 - ((DimLen.Value * 0.7) / 2)))
                surfaceOutput = New Projection3d(New LineString3d(controlPoints), New Vector(1.0, 0.0, 0.0), DimSThk.Value * (1 / 4), True)
                surfaceOutput.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("SurfaceCoverBox2") = surfaceOutput
            End If

            If DimSThk.Value * 0.5 > 0 Then
                ' The cylinder starts at −DimDep − DimSThk/2, the outer face of the second layer.
                ' If it is built along local +X, the flip carries it a further DimSThk/2 outward,
                ' so the three pieces stack to DimSThk beyond x = −DimDep.
                symbolTranslation = New Vector(0 - DimDep.Value - (DimSThk.Value * (1 / 2)), 0, 0)
                symbolEulerAngles = New Vector(0, 180 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                symbolMatrix = surfaceMatrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius is a tenth of DimLen (0.012938125 by default) and the length is half
                ' of DimSThk (0.034925 by default).
                surfaceOutput = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimLen.Value * 0.2) / 2), DimSThk.Value * (1 / 2))
                surfaceOutput.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("SurfaceCylinder1") = surfaceOutput
            End If

            'Surface Cover 2
            Dim surface2Output As Projection3d
            ' The same three pieces as cover 1, shifted to the −Y side; they are built in a
            ' different order, but each is stored under its own name.
            symbolTranslation = New Vector(0, (DimSW.Value / 2) - (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surface2Matrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)

            If DimSThk.Value * 0.5 > 0 Then
                symbolTranslation = New Vector(0 - DimDep.Value - (DimSThk.Value * (1 / 2)), 0, 0)
                symbolEulerAngles = New Vector(0, 180 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                symbolMatrix = surface2Matrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                surface2Output = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimLen.Value * 0.2) / 2), DimSThk.Value * (1 / 2))
                surface2Output.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("Surface2Cylinder1") = surface2Output
            End If
            If DimSThk.Value * 0.25 > 0 Then
                symbolTranslation = New Vector(0 - DimDep.Value, 0, 0)
                symbolEulerAngles = New Vector(0, 180 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                symbolMatrix = surface2Matrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim controlPoints As New System.Collections.ObjectModel.Collection(Of Position)
                controlPoints.Add(New Position(0, 0 - (DimSW.Value / 2), 0 - (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (DimSW.Value / 2), 0 - (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 + (DimSW.Value / 2), 0 + (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (DimSW.Value / 2), 0 + (DimLen.Value / 2)))
                controlPoints.Add(New Position(0, 0 - (DimSW.Value / 2), 0 - (DimLen.Value / 2)))
                surface2Output = New Projection3d(New LineString3d(controlPoints), New Vector(1.0, 0.0, 0.0), DimSThk.Value * (1 / 4), True)
                surface2Output.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("SurfaceCover2Box1") = surface2Output
            End If
            If DimSThk.Value * 0.25 > 0 Then
                symbolTranslation = New Vector(0 - DimDep.Value - (DimSThk.Value * (1 / 4)), 0, 0)
                symbolEulerAngles = New Vector(0, 180 * Math.PI / 180, 0)
                symbolMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
                symbolMatrix = surface2Matrix * symbolMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim controlPoints As New System.Collections.ObjectModel.Collection(Of Position)
                controlPoints.Add(New Position(0, 0 - ((DimSW.Value * 0.7) / 2), 0 - ((DimLen.Value * 0.7) / 2)))
                controlPoints.Add(New Position(0, 0 + ((DimSW.Value * 0.7) / 2), 0 - ((DimLen.Value * 0.7) / 2)))
                controlPoints.Add(New Position(0, 0 + ((DimSW.Value * 0.7) / 2), 0 + ((DimLen.Value * 0.7) / 2)))
                controlPoints.Add(New Position(0, 0 - ((DimSW.Value * 0.7) / 2), 0 + ((DimLen.Value * 0.7) / 2)))
                controlPoints.Add(New Position(0, 0 - ((DimSW.Value * 0.7) / 2), 0 - ((DimLen.Value * 0.7) / 2)))
                surface2Output = New Projection3d(New LineString3d(controlPoints), New Vector(1.0, 0.0, 0.0), DimSThk.Value * (1 / 4), True)
                surface2Output.Transform(symbolMatrix)
                SimplePhysical.Outputs.Item("SurfaceCover2Box2") = surface2Output
            End If

            symbolTranslation = New Vector(0, 0, 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            mountMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, 0 - (DimSW.Value / 2) + (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surfaceMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, (DimSW.Value / 2) - (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surface2Matrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)

            symbolTranslation = New Vector(0, 0, 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            mountMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, 0 - (DimSW.Value / 2) + (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surfaceMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, (DimSW.Value / 2) - (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surface2Matrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)

            symbolTranslation = New Vector(0, 0, 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            mountMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, 0 - (DimSW.Value / 2) + (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surfaceMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, (DimSW.Value / 2) - (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surface2Matrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)

            symbolTranslation = New Vector(0, 0, 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            mountMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, 0 - (DimSW.Value / 2) + (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surfaceMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, (DimSW.Value / 2) - (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surface2Matrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)

            symbolTranslation = New Vector(0, 0, 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            mountMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, 0 - (DimSW.Value / 2) + (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surfaceMatrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
            symbolTranslation = New Vector(0, (DimSW.Value / 2) - (DimWid.Value / 2), 0)
            symbolEulerAngles = New Vector(0, 0, 0)
            surface2Matrix = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)

        Catch ex As Exception
            'You can handle the exception here according to the company standards for error handling.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same create-or-refresh steps for the datum point and both cable ports in turn. An
    ''' output the user deleted is skipped, a missing one is created, and an existing one is
    ''' re-evaluated only when the user does not control its behavior. CanDeleteIndependently is
    ''' then set to whether the user controls it.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            'Get the equipment object underlying the occurrence
            _equipment = CType(Me.Occurrence, Equipment)

            'Evaluates the position of all ports defined in the assembly with respect to the equipment coordinate system.
            'Evaluate the Datum Points
            If (DatumPoint1.HasBeenDeletedByUser = False) Then
                If (DatumPoint1.Output Is Nothing) Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If (IsBehaviorControlledByUser(DatumPoint1.Output) = False) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            'Evaluate the Nozzles
            If (CablePort1.HasBeenDeletedByUser = False) Then
                If (CablePort1.Output Is Nothing) Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If (IsBehaviorControlledByUser(CablePort1.Output) = False) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            If (CablePort2.HasBeenDeletedByUser = False) Then
                If (CablePort2.Output Is Nothing) Then
                    CablePort2.Output = CreateCablePort2()
                Else
                    If (IsBehaviorControlledByUser(CablePort2.Output) = False) Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            ' Called after every port is handled, and given the occurrence rather than _equipment.
            EvaluateWeightCG(Me.Occurrence)
        Catch ex As Exception
            'You can handle the exception here according to the company standards for error handling.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates cable port 1 from the equipment part's number with port index 1 and sets its
    ''' reference geometry. It then places the port through EvaluateCablePort1, so the create and
    ''' refresh paths share one placement routine.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        'Get the distribution port part
        Dim distributionPort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        'Define constraints on the port based on the port position. Port position constraint is defined by the 'PortPlacementType.PointAlongAnAxis' placement type.
        '"PortPlacementType.PointAlongAnAxis' port placement type defines a port that sits at a user specified location along a User specified axis. This port may or may not intersect the Equipment.

        'Add Port constraint
        distributionPort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim port As BusinessObject = distributionPort

        'Evalaute nozzle. For PortPlacementType.PointAlongAnAxis port evaluate position.
        EvaluateCablePort1(port)

        Return port
    End Function
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' CType throws InvalidCastException if the stored output is not a CablePort.
        Dim distributionPort As CablePort = CType(businessObject, CablePort)

        ' The placement type is set on every evaluation, not only at creation, so a refreshed port
        ' carries it as well.
        distributionPort.PortConstraint.PortPlacementType = PortPlacementType.PointAlongAnAxis

        'Evaluate port position and normal vector at port
        Dim symbolTranslation As Vector = New Vector(0 - DimHubDist.Value, 0, (DimLen.Value + (2 * DimHubH.Value)) / 2)
        Dim symbolEulerAngles As Vector = New Vector(0, 90 * Math.PI / 180, 0)
        Dim transformationMatrix As Matrix4X4 = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
        ' Multiplying by the equipment's matrix carries the local placement into model
        ' coordinates, so the port follows the equipment when it is moved or rotated.
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * transformationMatrix
        distributionPort.Location = portMatrix.Origin
        ' The normal is the matrix's X axis; before the equipment matrix is applied, the 90° turn
        ' makes it local (0, 0, −1).
        distributionPort.NormalVector = portMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Works like CreateCablePort1, but with port index 2, its own output as reference geometry and
    ''' EvaluateCablePort2 for placement.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        'Get the distribution port part
        Dim distributionPort As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)

        'Define constraints on the port based on the port position. Port position constraint is defined by the 'PortPlacementType.PointAlongAnAxis' placement type.
        '"PortPlacementType.PointAlongAnAxis' port placement type defines a port that sits at a user specified location along a User specified axis. This port may or may not intersect the Equipment.

        'Add Port constraint
        distributionPort.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim port As BusinessObject = distributionPort

        'Evalaute nozzle. For PortPlacementType.PointAlongAnAxis port evaluate position.
        EvaluateCablePort2(port)

        Return port
    End Function
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim distributionPort As CablePort = CType(businessObject, CablePort)

        distributionPort.PortConstraint.PortPlacementType = PortPlacementType.PointAlongAnAxis

        'Evaluate port position and normal vector at port
        Dim symbolTranslation As Vector = New Vector(0 - DimHubDist.Value, 0, (0 - DimLen.Value - (2 * DimHubH.Value)) / 2)
        Dim symbolEulerAngles As Vector = New Vector(0, 90 * Math.PI / 180, 0)
        Dim transformationMatrix As Matrix4X4 = GetTransformationMatrix(symbolTranslation, symbolEulerAngles)
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * transformationMatrix
        distributionPort.Location = portMatrix.Origin
        distributionPort.NormalVector = portMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the origin, in the analytical physical aspect
    ''' and with no axis. It then places it through EvaluateDatumPoint1, so creation and refresh
    ''' share the placement.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        'A datum point is defined by GenericShape. To create a datum point you need to provide
        '1. Name of the datum point
        '2. Aspect name of the datum point
        '3. Axis across which the geometry is defined. For datum point, it is set to "AxisDirection.None"
        '4. Position
        Dim datumPosition As New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.0)
        Dim datumPoint As GenericShape = CreateDatumShape("DatumPoint1", AspectID.AnalyticalPhysical, AxisDirection.None, datumPosition)
        Dim datumPointObject As BusinessObject = datumPoint
        EvaluateDatumPoint1(datumPointObject)
        Return datumPointObject
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPoint As GenericShape = CType(businessObject, GenericShape)
        'Position the Datum Point
        Dim cp1 As New Position(0.0, 0.0, 0.0)

        ' Puts the datum at (0, 0, 0) relative to its parent, so it stays at the equipment's own
        ' origin whatever the inputs are.
        SetChildPositonRelativeToParent(datumPoint, cp1)
    End Sub

    ''' <summary>
    ''' Returns Math.Atan of d, an angle in radians between −π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function
    
    ''' <summary>
    ''' ICustomWeightCG entry point; EvaluateAssembly calls it last, passing the occurrence.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
