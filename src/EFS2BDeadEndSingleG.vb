' Builds the 3D physical shape of an equipment symbol from fourteen dimension inputs, and places a
' datum point and one cable port on it. ConstructOutputs draws each solid in local coordinates,
' moves it with a matrix from GetTransformationMatrix, and stores it under a fixed name in the
' Physical aspect. A shape is skipped when its governing size is not positive. EvaluateAssembly is
' a separate pass: it caches the occurrence in _equipment, creates or refreshes the datum and the
' cable port, then calls EvaluateWeightCG. The port's placement reuses the hub distance, length
' and hub height inputs, so it follows the same dimensions as the hub geometry.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Inputs are numbered 1 to 14 in attribute order after the catalog part, and each carries a name,
''' a description and a default value. The shapes are stored in the Physical aspect, while the datum
''' and the cable port are assembly outputs.
''' </summary>
<VariableOutputs(), CacheOption(CacheOptionType.Cached), SymbolVersion("1.0.0.0")>
Public Class EFS2BDeadEndSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG


    ''' <summary>
    ''' Set at the start of EvaluateAssembly and read by CreateCablePort1 and EvaluateCablePort1 for
    ''' the part number and the placement matrix, so those methods depend on EvaluateAssembly
    ''' running first.
    ''' </summary>
    Dim _equipment As Equipment

    ' Inputs'

    'Catalog' 
    '--------'
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    'OccurrenceAttributes'
    '--------------------'
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 8.731250e-003)>
    Public DimBoltDia As InputDouble

    ''' <summary>
    ''' Sets the Y offset of the two bolts, which sit at +DimBoltH and -DimBoltH.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 3.333750e-002)>
    Public DimBoltH As InputDouble

    ''' <summary>
    ''' The bolts sit at Z = +DimBoltV/2 and -DimBoltV/2, so this is the full vertical spacing
    ''' between them.
    ''' </summary>
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 1.492250e-001)>
    Public DimBoltV As InputDouble

    ''' <summary>
    ''' Sets the outer face of the body at X = -DimDep, which is where the surface cover layers
    ''' begin.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 6.350000e-002)>
    Public DimDep As InputDouble

    ''' <summary>
    ''' Scaled by 1.25 for the hub cylinder diameter, and also widens the second mount bar.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 1.270000e-002)>
    Public DimHubD As InputDouble

    ''' <summary>
    ''' Sets the X offset of both the hub cylinder and the cable port, so the port stays in line
    ''' with the hub.
    ''' </summary>
    <InputDouble(7, "DimHubDist", "Hub Distance", 1.905000e-002)>
    Public DimHubDist As InputDouble

    ''' <summary>
    ''' Extends the hub length, places both mount bars at Z = ±(DimLen/2 + DimHubH), and times 1.25
    ''' gives their projection depth.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 2.063750e-002)>
    Public DimHubH As InputDouble

    ''' <summary>
    ''' Sets the extruded depth of the body box, because DimDep - (DimDep - DimInDep) in
    ''' ConstructOutputs reduces to this value.
    ''' </summary>
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 5.397500e-002)>
    Public DimInDep As InputDouble

    ''' <summary>
    ''' Sets the body and cover length along Z. It also scales the cover cylinders: their radius is
    ''' 0.1 × DimLen and their Z offset is ±0.15 × DimLen.
    ''' </summary>
    <InputDouble(10, "DimLen", "Enclosure Length", 1.2938125e-001)>
    Public DimLen As InputDouble

    ''' <summary>
    ''' Used both as the bolt length and as the thickness of each mount bar profile.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 1.190625e-002)>
    Public DimMThk As InputDouble

    ''' <summary>
    ''' Only fractions of this value are drawn: 0.25 for each of the two cover boxes and 0.5 for the
    ''' cover cylinders.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 6.985000e-002)>
    Public DimSThk As InputDouble

    ''' <summary>
    ''' Sets the cover width, and also sets the widths and Y offsets of both mount bars.
    ''' </summary>
    <InputDouble(13, "DimSW", "Surface Cover Width", 8.890000e-002)>
    Public DimSW As InputDouble

    ''' <summary>
    ''' Used only for the Y width of the body box.
    ''' </summary>
    <InputDouble(14, "DimWid", "Enclosure Width", 8.890000e-002)>
    Public DimWid As InputDouble



    ' Outputs'
    '--------'
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Invisible)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' The cable port is created and placed in EvaluateAssembly, not in ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Disabled)>
    Public CablePort1 As AssemblyOutput


    'Aspects'
    '-------'
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition


    ''' <summary>
    ''' Holds a flat copy of a PipePortDef, with NPD split into a numeric size and a unit string.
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

        Public Sub New(pipePortDef As PipePortDef)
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


    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)

        Dim sroy As Double = Math.Sin(eulerAngles.Y / 2.0)
        Dim croy As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim sroz As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim croz As Double = Math.Cos(eulerAngles.Z / 2.0)
        Dim srox As Double = Math.Sin(eulerAngles.X / 2.0)
        Dim crox As Double = Math.Cos(eulerAngles.X / 2.0)

        Dim croyCroz As Double = croy * croz
        Dim sroySroz As Double = sroy * sroz

        ' Calculate quaternion elements
        Dim fX As Double = srox * croyCroz - crox * sroySroz
        Dim fY As Double = crox * sroy * croz + srox * croy * sroz
        Dim fZ As Double = crox * croy * sroz - srox * sroy * croz
        Dim fW As Double = crox * croyCroz + srox * sroySroz

        ' Create quaternion-derived rotation matrix
        Dim orientation As New Matrix4X4()
        ' Indices 0–2, 4–6 and 8–10 hold the images of the local X, Y and Z axes, and 12–14 hold
        ' the translation. For angles (0, π/2, 0), fY = fW = √2/2, so indices 0–2 become (0, 0,
        ' -1) and indices 8–10 become (1, 0, 0).
        orientation.SetIndexValue(0, fW * fW + fX * fX - fY * fY - fZ * fZ)
        orientation.SetIndexValue(1, 2.0 * fX * fY + 2.0 * fW * fZ)
        orientation.SetIndexValue(2, 2.0 * fX * fZ - 2.0 * fW * fY)
        orientation.SetIndexValue(3, 0.0)

        orientation.SetIndexValue(4, 2.0 * fX * fY - 2.0 * fW * fZ)
        orientation.SetIndexValue(5, fW * fW - fX * fX + fY * fY - fZ * fZ)
        orientation.SetIndexValue(6, 2.0 * fY * fZ + 2.0 * fW * fX)
        orientation.SetIndexValue(7, 0.0)

        orientation.SetIndexValue(8, 2.0 * fX * fZ + 2.0 * fW * fY)
        orientation.SetIndexValue(9, 2.0 * fY * fZ - 2.0 * fW * fX)
        orientation.SetIndexValue(10, fW * fW - fX * fX - fY * fY + fZ * fZ)
        orientation.SetIndexValue(11, 0.0)

        ' Set translation
        orientation.SetIndexValue(12, translation.X)
        orientation.SetIndexValue(13, translation.Y)
        orientation.SetIndexValue(14, translation.Z)
        orientation.SetIndexValue(15, 1.0)

        Return orientation
    End Function


    Protected Overrides Sub ConstructOutputs()
        Try
            Dim helper As New SymbolGeometryHelper()
            Dim workingOrientation, workingVector As Vector
            ' As New applies to each name in the list, so each of the three variables starts with
            ' its own new matrix.
            Dim tempMatrix, baseMatrix, coverMatrix As New Matrix4X4
            Dim box As Projection3d


            'Enclosure Body
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                workingVector = New Vector(-(DimDep.Value - DimInDep.Value), 0.0, 0.0)
                workingOrientation = New Vector(0.0, Math.PI, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)


                ' The active matrix is reset before every primitive, so each solid is built in
                ' local coordinates and is positioned only by its own Transform call.
                helper.SetActiveMatrix(New Matrix4X4)
                Dim points1 As New Collection(Of Position)
                ' Five points outline a closed rectangle in the X = 0 plane; the last point
                ' repeats the first to close the loop.
                points1.Add(New Position(0, -(DimWid.Value) / 2.0, -(DimLen.Value) / 2.0))
                points1.Add(New Position(0, (DimWid.Value) / 2.0, -(DimLen.Value) / 2.0))
                points1.Add(New Position(0, (DimWid.Value) / 2.0, (DimLen.Value) / 2.0))
                points1.Add(New Position(0, -(DimWid.Value) / 2.0, (DimLen.Value) / 2.0))
                points1.Add(New Position(0, -(DimWid.Value) / 2.0, -(DimLen.Value) / 2.0))
                ' The profile is extruded along local +X, and the π rotation then turns that
                ' direction to -X, which is why the translation is the near face rather than the
                ' far one.
                box = New Projection3d(New LineString3d(points1), New Vector(1.0, 0.0, 0.0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                box.Transform(tempMatrix)
                SimplePhysical.Outputs("BodyBox1") = box
            End If


            'Enclosure Side Hub
            If DimLen.Value + DimHubH.Value > 0 Then
                workingVector = New Vector(-DimHubDist.Value, 0.0, (DimLen.Value) / 2.0)
                workingOrientation = New Vector(0.0, Math.PI / 2, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)


                helper.SetActiveMatrix(New Matrix4X4)
                ' With the defaults, the radius is 0.0127 × 1.25 / 2 = 0.0079375 and the length is
                ' 0.12938125 + 0.0206375 = 0.15001875. The cast is needed because CreateCylinder
                ' returns a BusinessObject.
                Dim cyl As BusinessObject = helper.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2.0, DimLen.Value + DimHubH.Value)
                CType(cyl, Projection3d).Transform(tempMatrix)
                SimplePhysical.Outputs("HubCylinder1") = cyl
            End If

            ' Zero translation and zero angles give fW = 1, so baseMatrix is the identity and
            ' multiplying by it leaves each bolt and mount bar matrix unchanged.
            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            baseMatrix = GetTransformationMatrix(workingVector, workingOrientation)


            'Enclosure Bolts
            If DimMThk.Value > 0 Then
                workingVector = New Vector(0.0, DimBoltH.Value, DimBoltV.Value / 2.0)
                workingOrientation = New Vector(0.0, Math.PI, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)
                tempMatrix = baseMatrix * tempMatrix


                helper.SetActiveMatrix(New Matrix4X4)
                Dim cyl As BusinessObject = helper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value) / 2.0, DimMThk.Value)
                CType(cyl, Projection3d).Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt1") = cyl
            End If

            If DimMThk.Value > 0 Then
                ' Negating both offsets puts the second bolt at the diagonally opposite corner
                ' from the first.
                workingVector = New Vector(0.0, -DimBoltH.Value, -DimBoltV.Value / 2.0)
                workingOrientation = New Vector(0.0, Math.PI, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)
                tempMatrix = baseMatrix * tempMatrix


                helper.SetActiveMatrix(New Matrix4X4)
                Dim cyl As BusinessObject = helper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value) / 2.0, DimMThk.Value)
                CType(cyl, Projection3d).Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt2") = cyl
            End If


            'Mount Bars
            If DimHubH.Value * 1.25 > 0 Then
                ' Y = DimSW/2 - DimSW/8 = 3 × DimSW/8, which puts the bar's outer edge at DimSW/2.
                ' With the defaults, Y = 0.0889 × 0.375 = 0.0333375.
                workingVector = New Vector(-DimMThk.Value / 2.0, -DimSW.Value / 8.0 + DimSW.Value * 0.5, DimLen.Value / 2.0 + DimHubH.Value)
                workingOrientation = New Vector(0.0, Math.PI / 2, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)
                tempMatrix = baseMatrix * tempMatrix


                helper.SetActiveMatrix(New Matrix4X4)
                Dim points2 As New Collection(Of Position)
                ' The profile is DimSW/4 wide in Y and DimMThk thick in Z, centered on the local
                ' origin.
                points2.Add(New Position(0, -((DimSW.Value / 4.0) / 2.0), -(DimMThk.Value / 2.0)))
                points2.Add(New Position(0, (DimSW.Value / 4.0) / 2.0, -(DimMThk.Value / 2.0)))
                points2.Add(New Position(0, (DimSW.Value / 4.0) / 2.0, DimMThk.Value / 2.0))
                points2.Add(New Position(0, -((DimSW.Value / 4.0) / 2.0), DimMThk.Value / 2.0))
                points2.Add(New Position(0, -((DimSW.Value / 4.0) / 2.0), -(DimMThk.Value / 2.0)))
                box = New Projection3d(New LineString3d(points2), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                box.Transform(tempMatrix)
                SimplePhysical.Outputs("MountBox1") = box
            End If

            If DimHubH.Value * 1.25 > 0 Then
                ' The second bar is mirrored to the negative-Z end with a -π/2 rotation. With the
                ' defaults, Y = -0.022225 + 0.00396875 = -0.01825625.
                workingVector = New Vector(-DimMThk.Value / 2.0, -DimSW.Value / 4.0 + (DimHubD.Value * 1.25) / 4.0, -DimLen.Value / 2.0 - DimHubH.Value)
                workingOrientation = New Vector(0.0, -Math.PI / 2, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)
                tempMatrix = baseMatrix * tempMatrix


                helper.SetActiveMatrix(New Matrix4X4)
                Dim points2 As New Collection(Of Position)
                ' The half-width is (DimSW/2 + 1.25 × DimHubD/2)/2, so this bar is wider than the
                ' first whenever 1.25 × DimHubD exceeds 0, which is true for the defaults.
                points2.Add(New Position(0, -((DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0), -(DimMThk.Value / 2.0)))
                points2.Add(New Position(0, (DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0, -(DimMThk.Value / 2.0)))
                points2.Add(New Position(0, (DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0, DimMThk.Value / 2.0))
                points2.Add(New Position(0, -((DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0), DimMThk.Value / 2.0))
                points2.Add(New Position(0, -((DimSW.Value / 2.0 + DimHubD.Value * 1.25 / 2.0) / 2.0), -(DimMThk.Value / 2.0)))
                box = New Projection3d(New LineString3d(points2), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                box.Transform(tempMatrix)
                SimplePhysical.Outputs("MountBox2") = box
            End If


            'Surface Cover
            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            coverMatrix = GetTransformationMatrix(workingVector, workingOrientation)


            ' The first cover slab starts at X = -DimDep and, after the flip, runs 0.25 × DimSThk
            ' outward. With the defaults, it spans -0.0635 to -0.0809625.
            If DimSThk.Value * 0.25 > 0 Then
                workingVector = New Vector(-DimDep.Value, 0.0, 0.0)
                workingOrientation = New Vector(0.0, Math.PI, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)
                tempMatrix = coverMatrix * tempMatrix


                helper.SetActiveMatrix(New Matrix4X4)
                Dim points3 As New Collection(Of Position)
                points3.Add(New Position(0, -(DimSW.Value / 2.0), -(DimLen.Value / 2.0)))
                points3.Add(New Position(0, (DimSW.Value / 2.0), -(DimLen.Value / 2.0)))
                points3.Add(New Position(0, (DimSW.Value / 2.0), (DimLen.Value / 2.0)))
                points3.Add(New Position(0, -((DimSW.Value / 2.0)), (DimLen.Value / 2.0)))
                points3.Add(New Position(0, -((DimSW.Value / 2.0)), -(DimLen.Value / 2.0)))
                box = New Projection3d(New LineString3d(points3), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                box.Transform(tempMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox1") = box
            End If

            If DimSThk.Value * 0.25 > 0 Then
                ' Starting at -DimDep - 0.25 × DimSThk stacks the second slab directly on the
                ' outer face of the first.
                workingVector = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0.0, 0.0)
                workingOrientation = New Vector(0.0, Math.PI, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)
                tempMatrix = coverMatrix * tempMatrix


                helper.SetActiveMatrix(New Matrix4X4)
                Dim points3 As New Collection(Of Position)
                ' Scaling both width and length by 0.7 makes the outer slab a smaller, centered
                ' step on the first.
                points3.Add(New Position(0, -((DimSW.Value * 0.7) / 2.0), -((DimLen.Value * 0.7) / 2.0)))
                points3.Add(New Position(0, (DimSW.Value * 0.7) / 2.0, -((DimLen.Value * 0.7) / 2.0)))
                points3.Add(New Position(0, (DimSW.Value * 0.7) / 2.0, (DimLen.Value * 0.7) / 2.0))
                points3.Add(New Position(0, -((DimSW.Value * 0.7) / 2.0), (DimLen.Value * 0.7) / 2.0))
                points3.Add(New Position(0, -((DimSW.Value * 0.7) / 2.0), -((DimLen.Value * 0.7) / 2.0)))
                box = New Projection3d(New LineString3d(points3), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                box.Transform(tempMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox2") = box
            End If

            If DimSThk.Value * 0.5 > 0 Then
                ' Both cover cylinders start at -DimDep - 0.5 × DimSThk and sit at Z = +0.15 ×
                ' DimLen and -0.15 × DimLen, symmetric about the center.
                workingVector = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0.0, (DimLen.Value * 0.15))
                workingOrientation = New Vector(0.0, Math.PI, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)
                tempMatrix = coverMatrix * tempMatrix


                helper.SetActiveMatrix(New Matrix4X4)
                ' The radius is 0.1 × DimLen. With the defaults, that is 0.012938125, and the
                ' length is 0.034925.
                Dim cyl As BusinessObject = helper.CreateCylinder(OccurrenceConnection, (DimLen.Value * 0.2) / 2.0, DimSThk.Value * 0.5)
                CType(cyl, Projection3d).Transform(tempMatrix)
                SimplePhysical.Outputs("SurfaceCylinder1") = cyl
            End If

            If DimSThk.Value * 0.5 > 0 Then
                workingVector = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0.0, -(DimLen.Value * 0.15))
                workingOrientation = New Vector(0.0, Math.PI, 0.0)
                tempMatrix = GetTransformationMatrix(workingVector, workingOrientation)
                tempMatrix = coverMatrix * tempMatrix


                helper.SetActiveMatrix(New Matrix4X4)
                Dim cyl As BusinessObject = helper.CreateCylinder(OccurrenceConnection, (DimLen.Value * 0.2) / 2.0, DimSThk.Value * 0.5)
                CType(cyl, Projection3d).Transform(tempMatrix)
                SimplePhysical.Outputs("SurfaceCylinder2") = cyl
            End If


            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            baseMatrix = GetTransformationMatrix(workingVector, workingOrientation)


            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            coverMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            baseMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            coverMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            baseMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            coverMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            baseMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            coverMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            baseMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            coverMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            baseMatrix = GetTransformationMatrix(workingVector, workingOrientation)

            workingVector = New Vector(0, 0, 0)
            workingOrientation = New Vector(0, 0, 0)
            coverMatrix = GetTransformationMatrix(workingVector, workingOrientation)


        Catch ex As Exception
            ' Rethrow preserves the original stack trace, so the caller sees the failure as if no
            ' handler were present.
            Throw
        End Try
    End Sub

    Public Overrides Sub EvaluateAssembly()

        Try
            ' This must come before the port code, because CreateCablePort1 and EvaluateCablePort1
            ' read _equipment.
            _equipment = CType(Occurrence, Equipment)

            ' A user-deleted output is left alone. A missing output is created, and an existing
            ' one is recomputed only while the user has not taken control of its behavior.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed exactly when the user controls the output, so
                ' system-driven outputs stay tied to the assembly.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Runs after both outputs, so it sees the occurrence with its datum and port in place.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    'Create Cable Ports'
    '------------------'
    Private Function CreateCablePort1() As BusinessObject
        ' Port number 1 is bound to the occurrence's part number. Creation ends by running the
        ' same evaluation used on later passes, so new and refreshed ports get identical
        ' placement.
        Dim port1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment)
        port1.PortConstraint.ReferenceGeometry = CablePort1.Output
        CreateCablePort1 = port1
        EvaluateCablePort1(CreateCablePort1)
    End Function
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port1 As CablePort = CType(businessObject, CablePort)

        ' Placement is relative to the equipment coordinate system, which matches composing with
        ' _equipment.Matrix below.
        port1.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometryEquipmentCsys

        ' Z = -(DimLen + 2 × DimHubH)/2 = -(DimLen/2 + DimHubH). With the defaults, the location
        ' is (-0.01905, 0, -0.085328125) in local coordinates.
        Dim workingVector As New Vector(-DimHubDist.Value, 0.0, (-DimLen.Value - 2 * DimHubH.Value) / 2.0)
        Dim workingOrientation As New Vector(0.0, Math.PI / 2.0, 0.0)

        ' Composing with the equipment's matrix makes the port follow the occurrence's placement.
        ' The local π/2 rotation about Y turns local X to (0, 0, -1) before that.
        Dim toMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(workingVector, workingOrientation), Matrix4X4)
        port1.Location = toMatrix.Origin
        ' The port normal is the composed X axis, that is, the rotated local X direction.
        port1.NormalVector = toMatrix.XAxis
    End Sub

    'Create Datum Port(s)'
    '-------------------'
    Private Function CreateDatumPoint1() As BusinessObject
        Dim borigin As New Position(0.0, 0.0, 0.0)
        ' The datum is created at the origin in the Structural aspect with the Front axis
        ' direction, and is then passed through the normal evaluation.
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Structural, AxisDirection.Front, borigin)
        CreateDatumPoint1 = shape
        EvaluateDatumPoint1(CreateDatumPoint1)
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim shape As GenericShape = CType(businessObject, GenericShape)
        Dim origin As New Position(0, 0, 0)
        ' Each evaluation snaps the datum back to the parent's origin, discarding any offset that
        ' was not user-controlled.
        SetChildPositonRelativeToParent(shape, origin)
    End Sub

    ''' <summary>
    ''' Math.Atan returns radians in the open range -π/2 to π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ArcTan = Math.Atan(d)
    End Function


    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
        'Not Implemented'
    End Sub
End Class
