' Generates the solid geometry, a datum point and one cable port of an equipment symbol from a
' catalog part and thirteen dimension inputs. ConstructOutputs builds eleven solids in the
' Physical aspect, each only when its size test is positive. Each solid is a closed profile
' extruded by Projection3d or a helper cylinder, made in local coordinates and then moved by a
' matrix from GetTransformationMatrix. EvaluateAssembly runs on its own path. It first caches the
' occurrence as Equipment, because the cable-port methods read its part number and matrix. It then
' creates or re-evaluates the datum point and the port, and finally calls EvaluateWeightCG.
Option Explicit On

Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services


''' <summary>
''' Every solid in ConstructOutputs is stored only when its own size test passes, so which named
''' outputs the Physical aspect holds depends on the input values.
''' </summary>
<CacheOption(CacheOptionType.Cached)>
<VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class EFSESDeadEndSingleG : Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition : Implements ICustomWeightCG


    ''' <summary>
    ''' Assigned from Occurrence at the start of EvaluateAssembly. CreateCablePort1 and
    ''' EvaluateCablePort1 read its part number and matrix, so they must run after that assignment.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment


    ''' <summary>
    ''' The attribute numbers fix input order: the catalog part is 1 and the dimension doubles
    ''' follow as 2 to 14. Each InputDouble also carries a name, a label and a default value, and
    ''' the worked numbers in the comments below use those defaults.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble

    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble

    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble

    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0635)>
    Public DimDep As InputDouble

    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)>
    Public DimHubD As InputDouble

    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)>
    Public DimHubDist As InputDouble

    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble

    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.053975)>
    Public DimInDep As InputDouble

    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)>
    Public DimLen As InputDouble

    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)>
    Public DimMThk As InputDouble

    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.060325)>
    Public DimSThk As InputDouble

    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble

    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)>
    Public DimWid As InputDouble


    ''' <summary>
    ''' Neither assembly output is built in ConstructOutputs. Each is created on demand in
    ''' EvaluateAssembly when its Output is still Nothing.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Unknown)>
    Public DatumPoint1 As AssemblyOutput


    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.IsReadOnly)>
    Public CablePort1 As AssemblyOutput

    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Holds a flat copy of a catalog pipe port definition. Almost every field is read straight
    ''' from the same-named PipePortDef property. NPD is split into its size and its units.
    ''' FlangeProjection and SeatingDepth depend on the termination class.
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

        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

            EndPractice = pipePortDef.EndPractice

            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only termination class 5 keeps the definition's projection and seating depth in
            ' FlangeProjection and SeatingDepth. Any other class forces both to 0, while
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth still hold the raw
            ' definition values.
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

    ''' <summary>
    ''' Builds a placement from three angles in radians plus a translation. The half-angles form a
    ''' unit quaternion (x, y, z, w), which is expanded into the nine rotation terms. The
    ''' translation sits in its own slots, so a point is rotated first and then offset.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        Dim SinY As Double = Math.Sin(eulerAngles.Y / 2)
        Dim CosY As Double = Math.Cos(eulerAngles.Y / 2)
        Dim SinZ As Double = Math.Sin(eulerAngles.Z / 2)
        Dim CosZ As Double = Math.Cos(eulerAngles.Z / 2)
        Dim SinX As Double = Math.Sin(eulerAngles.X / 2)
        Dim CosX As Double = Math.Cos(eulerAngles.X / 2)

        ' Zero angles give x = y = z = 0 and w = 1. Indices 0, 5 and 10 then become 1 and the
        ' other rotation terms 0, so the result is the identity. Every world matrix in
        ' ConstructOutputs is built this way.
        Dim CosYCosZ = CosY * CosZ
        Dim SinYSinZ = SinY * SinZ
        Dim x = SinX * CosYCosZ - CosX * SinYSinZ
        Dim y = CosX * SinY * CosZ + SinX * CosY * SinZ
        Dim z = CosX * CosY * SinZ - SinX * SinY * CosZ
        Dim w = CosX * CosYCosZ + SinX * SinYSinZ

        ' Indices 0 to 10 hold the rotation, 12 to 14 the translation, and 15 is set to 1. For
        ' example, angles (0, π, 0) give y = 1 and every other term 0, so indices 0, 5 and 10
        ' become -1, 1 and -1: a half turn about Y that reverses X and Z. Angles (0, π/2, 0)
        ' give indices 0 to 2 as (0, 0, -1) and 8 to 10 as (1, 0, 0). With -π/2 the signs flip
        ' to (0, 0, 1) and (-1, 0, 0).
        Dim matrix As New Matrix4X4()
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

        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        Return matrix
    End Function

    ''' <summary>
    ''' Every block below follows one recipe. It picks an offset and a rotation, builds a local
    ''' matrix, and for the later solids premultiplies that by a world matrix. It then creates a
    ''' profile extrusion or a cylinder, transforms it, and stores it under a fixed name in the
    ''' Physical aspect.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try

            Dim geomHelper As SymbolGeometryHelper = New SymbolGeometryHelper()

            Dim myMatrix As New Matrix4X4
            Dim worldMatrix As New Matrix4X4
            Dim worldMatrix2 As New Matrix4X4
            Dim disp As Vector
            Dim rotation As Vector

            ' The test reduces to DimInDep > 0, because False Xor b is just b and DimDep - (DimDep
            ' - DimInDep) equals DimInDep. The same expression is used as the extrusion length.
            If (False Xor DimDep.Value - (DimDep.Value - DimInDep.Value) > 0) Then

                ' With the defaults, the profile at X = 0 is extruded 0.053975 along +X. The half
                ' turn about Y sends it toward -X. The offset -(0.0635 - 0.053975) = -0.009525
                ' then places it between X = -0.009525 and X = -0.0635, so its far face lands on
                ' -DimDep.
                disp = New Vector(-(DimDep.Value - DimInDep.Value), 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)

                geomHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position) = New Collection(Of Position)
                ' The rectangle repeats its first corner as the fifth point to close the profile.
                ' It spans DimWid in Y and DimLen in Z, centred on the origin.
                positions.Add(New Position(0.0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0.0, DimWid.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0.0, DimWid.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0.0, -DimWid.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0.0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                Dim CurvedCrossSection As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Vector(1.0, 0.0, 0.0), (DimDep.Value - (DimDep.Value - DimInDep.Value)), True)
                CurvedCrossSection.Transform(myMatrix)
                SimplePhysical.Outputs("BodyBox1") = CurvedCrossSection
            End If


            ' True And b is just b, so the hub cylinder is built whenever DimLen + DimHubH is
            ' positive.
            If (True And DimLen.Value + DimHubH.Value > 0) Then

                disp = New Vector(-(DimHubDist.Value), 0.0, (DimLen.Value / 2))
                rotation = New Vector(0.0, Math.PI / 2, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                geomHelper.SetActiveMatrix(New Matrix4X4())


                ' The radius is 1.25 × DimHubD / 2, which is 0.0079375 for the default 0.0127. The
                ' length DimLen + DimHubH is 0.15001875 with the defaults. The cylinder is placed
                ' at X = -DimHubDist and Z = DimLen / 2.
                Dim CurvedCylinder As Ingr.SP3D.Common.Middle.Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2.0, (DimLen.Value + DimHubH.Value))
                CurvedCylinder.Transform(myMatrix)
                SimplePhysical.Outputs("HubCylinder1") = CurvedCylinder
            End If


            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            ' Zero offset and zero angles make worldMatrix the identity, so each worldMatrix *
            ' myMatrix below equals myMatrix. Changing these two vectors would move both bolts and
            ' both mount boxes together.
            worldMatrix = GetTransformationMatrix(disp, rotation)
            If (True And DimMThk.Value > 0) Then

                ' Bolt1 sits at (0, DimBoltH, DimBoltV / 2), which is (0, 0.0333375, 0.0746125)
                ' with the defaults. Its radius is DimBoltDia / 2 and its length is DimMThk, so it
                ' disappears when the mount thickness is not positive.
                disp = New Vector(0.0, DimBoltH.Value, DimBoltV.Value / 2.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                myMatrix = worldMatrix * myMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())


                Dim CurvedCylinder As Ingr.SP3D.Common.Middle.Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2.0, DimMThk.Value)
                CurvedCylinder.Transform(myMatrix)
                SimplePhysical.Outputs("Bolt1") = CurvedCylinder
            End If

            If (True And DimMThk.Value > 0) Then

                ' Only the signs of Y and Z differ from Bolt1, so the two bolts sit diagonally
                ' opposite each other about the origin in the Y–Z plane.
                disp = New Vector(0.0, -DimBoltH.Value, -DimBoltV.Value / 2.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                myMatrix = worldMatrix * myMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())


                Dim CurvedCylinder As Ingr.SP3D.Common.Middle.Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2.0, DimMThk.Value)
                CurvedCylinder.Transform(myMatrix)
                SimplePhysical.Outputs("Bolt2") = CurvedCylinder
            End If

            ' Both mount boxes are made whenever DimHubH is positive. Each is extruded 1.25 ×
            ' DimHubH, which is 0.025796875 with the defaults.
            If (False Xor DimHubH.Value * 1.25 > 0) Then

                ' The Y offset is -DimSW / 8 + DimSW / 2 = 3 × DimSW / 8, which is 0.0333375 for
                ' the default width. The Z offset is DimLen / 2 + DimHubH, or 0.085328125. The
                ' profile is DimSW / 4 wide in Y and DimMThk high in Z.
                disp = New Vector(-DimMThk.Value / 2.0, -DimSW.Value / 8.0 + DimSW.Value * 0.5, DimLen.Value / 2 + DimHubH.Value)
                rotation = New Vector(0.0, Math.PI / 2, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                myMatrix = worldMatrix * myMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position) = New Collection(Of Position)
                positions.Add(New Position(0.0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))
                positions.Add(New Position(0.0, DimSW.Value / 4 / 2, -DimMThk.Value / 2, False))
                positions.Add(New Position(0.0, DimSW.Value / 4 / 2, DimMThk.Value / 2, False))
                positions.Add(New Position(0.0, -(DimSW.Value / 4) / 2, DimMThk.Value / 2, False))
                positions.Add(New Position(0.0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))
                Dim CurvedCrossSection As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Vector(1.0, 0.0, 0.0), (DimHubH.Value * 1.25), True)
                CurvedCrossSection.Transform(myMatrix)
                SimplePhysical.Outputs("MountBox1") = CurvedCrossSection
            End If

            If (False Xor DimHubH.Value * 1.25 > 0) Then

                ' MountBox2 is wider: DimSW / 2 + 1.25 × DimHubD / 2, or 0.0523875 with the
                ' defaults. It is centred at Y = -DimSW / 4 + 1.25 × DimHubD / 4 = -0.01825625. It
                ' sits at the opposite Z end and turns by -π/2 rather than π/2.
                disp = New Vector(-DimMThk.Value / 2.0, -DimSW.Value / 4.0 + DimHubD.Value * 1.25 / 4.0, -DimLen.Value / 2 - DimHubH.Value)
                rotation = New Vector(0.0, -Math.PI / 2, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                myMatrix = worldMatrix * myMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position) = New Collection(Of Position)
                positions.Add(New Position(0.0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                positions.Add(New Position(0.0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                positions.Add(New Position(0.0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                positions.Add(New Position(0.0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                positions.Add(New Position(0.0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                Dim CurvedCrossSection As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Vector(1.0, 0.0, 0.0), (DimHubH.Value * 1.25), True)
                CurvedCrossSection.Transform(myMatrix)
                SimplePhysical.Outputs("MountBox2") = CurvedCrossSection
            End If


            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            ' The surface-cover solids are composed with worldMatrix2, which these zero vectors
            ' also make the identity. A different value here would move the cover solids
            ' independently of the bolts and mounts.
            worldMatrix2 = GetTransformationMatrix(disp, rotation)
            ' Every cover solid is offset to -DimDep or beyond along X and given a half turn about
            ' Y, so it builds outward from the body's far face. Each test is DimSThk times a
            ' positive factor, so for ordinary values the five solids appear or vanish together.
            If (False Xor DimSThk.Value * 0.25 > 0) Then

                ' With the defaults this plate spans X from -0.0635 to -0.0635 - 0.25 × 0.060325 =
                ' -0.07858125. It covers DimSW by DimLen.
                disp = New Vector(-DimDep.Value, 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                myMatrix = worldMatrix2 * myMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position) = New Collection(Of Position)
                positions.Add(New Position(0.0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0.0, DimSW.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0.0, DimSW.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0.0, -DimSW.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0.0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                Dim CurvedCrossSection As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Vector(1.0, 0.0, 0.0), (DimSThk.Value * 0.25), True)
                CurvedCrossSection.Transform(myMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox1") = CurvedCrossSection
            End If

            If (False Xor DimSThk.Value * 0.05 > 0) Then

                ' This thin plate measures 0.05 × DimSW in Y by 0.3 × DimSW in Z and is extruded
                ' 0.05 × DimSThk. It starts 0.8 × DimSThk beyond -DimDep. The Z shift of 0.15 ×
                ' DimSW (0.013335 by default) equals the profile's half height, so the plate spans
                ' Z from 0 to 0.3 × DimSW.
                disp = New Vector(-DimDep.Value - DimSThk.Value * 0.8, 0.0, DimSW.Value * 0.6 / 4)
                rotation = New Vector(0.0, Math.PI, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                myMatrix = worldMatrix2 * myMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position) = New Collection(Of Position)
                positions.Add(New Position(0.0, -(DimSW.Value * 0.05) / 2, -(DimSW.Value * 0.6 / 2) / 2, False))
                positions.Add(New Position(0.0, DimSW.Value * 0.05 / 2, -(DimSW.Value * 0.6 / 2) / 2, False))
                positions.Add(New Position(0.0, DimSW.Value * 0.05 / 2, DimSW.Value * 0.6 / 2 / 2, False))
                positions.Add(New Position(0.0, -(DimSW.Value * 0.05) / 2, DimSW.Value * 0.6 / 2 / 2, False))
                positions.Add(New Position(0.0, -(DimSW.Value * 0.05) / 2, -(DimSW.Value * 0.6 / 2) / 2, False))
                Dim CurvedCrossSection As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Vector(1.0, 0.0, 0.0), (DimSThk.Value * 0.05), True)
                CurvedCrossSection.Transform(myMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox2") = CurvedCrossSection
            End If

            If (False Xor DimSThk.Value * 0.2 > 0) Then

                ' The profile is 0.125 × DimSW in Y by 0.48 × DimSW in Z, extruded 0.2 × DimSThk.
                ' It starts at the same X as SurfaceCoverBox2 but is centred on Z = 0.
                disp = New Vector(-DimDep.Value - DimSThk.Value * 0.8, 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                myMatrix = worldMatrix2 * myMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position) = New Collection(Of Position)
                positions.Add(New Position(0.0, -(DimSW.Value * 0.25 / 2) / 2, -(DimSW.Value * 0.48) / 2, False))
                positions.Add(New Position(0.0, DimSW.Value * 0.25 / 2 / 2, -(DimSW.Value * 0.48) / 2, False))
                positions.Add(New Position(0.0, DimSW.Value * 0.25 / 2 / 2, DimSW.Value * 0.48 / 2, False))
                positions.Add(New Position(0.0, -(DimSW.Value * 0.25 / 2) / 2, DimSW.Value * 0.48 / 2, False))
                positions.Add(New Position(0.0, -(DimSW.Value * 0.25 / 2) / 2, -(DimSW.Value * 0.48) / 2, False))
                Dim CurvedCrossSection As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Vector(1.0, 0.0, 0.0), (DimSThk.Value * 0.2), True)
                CurvedCrossSection.Transform(myMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox3") = CurvedCrossSection
            End If

            If (False Xor DimSThk.Value * 0.2 > 0) Then

                ' The radius is 0.25 × DimSW, or 0.022225 with the defaults, and the length is 0.2
                ' × DimSThk, or 0.012065. It starts 0.6 × DimSThk beyond -DimDep.
                disp = New Vector(-DimDep.Value - DimSThk.Value * 0.6, 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                myMatrix = worldMatrix2 * myMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())


                Dim CurvedCylinder As Ingr.SP3D.Common.Middle.Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, (DimSW.Value * 0.5) / 2.0, (DimSThk.Value * 0.2))
                CurvedCylinder.Transform(myMatrix)
                SimplePhysical.Outputs("SurfaceCylinder1") = CurvedCylinder
            End If

            If (False Xor DimSThk.Value * 0.35 > 0) Then

                disp = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                myMatrix = GetTransformationMatrix(disp, rotation)
                myMatrix = worldMatrix2 * myMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                Dim positions As Collection(Of Position) = New Collection(Of Position)
                ' The six vertices lie on a circle of radius R = 0.35 × DimLen. Two are at Z = ±R
                ' on the Y = 0 line, and four at Y = ±sin 60° × R, Z = ±R / 2. The first vertex is
                ' repeated to close the profile. With the default length R is 0.0452834375 and the
                ' Y extreme is about 0.03922.
                positions.Add(New Position(0.0, 0.0, -(DimLen.Value * 0.35)))
                positions.Add(New Position(0.0, -Math.Sin(60 * Math.PI / 180) * (DimLen.Value * 0.35), -(DimLen.Value * 0.35) / 2))
                positions.Add(New Position(0.0, -Math.Sin(60 * Math.PI / 180) * (DimLen.Value * 0.35), (DimLen.Value * 0.35) / 2))
                positions.Add(New Position(0.0, 0.0, DimLen.Value * 0.35))
                positions.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * (DimLen.Value * 0.35), (DimLen.Value * 0.35) / 2))
                positions.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * (DimLen.Value * 0.35), -(DimLen.Value * 0.35) / 2))
                positions.Add(New Position(0.0, 0.0, -(DimLen.Value * 0.35)))
                ' The hexagon is extruded 0.35 × DimSThk, starting 0.25 × DimSThk beyond -DimDep.
                Dim CurvedCrossSection As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(positions), New Vector(1.0, 0.0, 0.0), (DimSThk.Value * 0.35), True)
                CurvedCrossSection.Transform(myMatrix)
                SimplePhysical.Outputs("SurfaceHexagonalSolid1") = CurvedCrossSection
            End If


            ' Zero offsets and angles make each of these results the identity, so both world
            ' matrices end this method as the identity.
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix2 = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix2 = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix2 = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix2 = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix2 = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix = GetTransformationMatrix(disp, rotation)
            disp = New Vector(0.0, 0.0, 0.0)
            rotation = New Vector(0.0, 0.0, 0.0)
            worldMatrix2 = GetTransformationMatrix(disp, rotation)
        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace, so this
            ' handler passes every failure unchanged to the caller.
            Throw
        End Try
    End Sub

    Public Overrides Sub EvaluateAssembly()

        Try
            _equipment = CType(Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)
            ' Each output follows the same steps. It is skipped if the user deleted it, and
            ' created if it does not exist yet. Otherwise it is re-evaluated only when the user
            ' has not taken control of its behavior. CanDeleteIndependently then mirrors that
            ' control flag.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same pattern for the cable port. Its placement reads only _equipment and the
            ' dimension inputs, not the datum point, so the two blocks do not depend on each
            ' other's results.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub


    Private Function CreateCablePort1() As BusinessObject

        Dim newObject As Ingr.SP3D.Equipment.Middle.CablePort
        ' Builds the port against the equipment's part number with port index 1. It then places
        ' the port through EvaluateCablePort1, so creation and later updates share one placement
        ' rule.
        newObject = New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        newObject.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim outputObject As BusinessObject
        outputObject = newObject


        EvaluateCablePort1(outputObject)
        Return outputObject


    End Function


    Private Sub EvaluateCablePort1(outputObject As BusinessObject)

        Dim nozzle As Ingr.SP3D.Equipment.Middle.CablePort
        nozzle = outputObject
        CType(nozzle, Ingr.SP3D.Equipment.Middle.GenericPort).PortConstraint.PortPlacementType = _
            Ingr.SP3D.Equipment.Middle.PortPlacementType.AlongEdge

        ' The port origin is offset to X = -DimHubDist, the same X as the hub cylinder. Its Z is
        ' -(DimLen + 2 × DimHubH) / 2, which is -0.085328125 with the defaults. With a quarter
        ' turn about Y, the matrix's X axis becomes (0, 0, -1), as in the rotation example, and
        ' that axis becomes the port normal.
        Dim disp = New Vector(-DimHubDist.Value, 0.0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        Dim rotation = New Vector(0.0, Math.PI / 2, 0.0)
        ' Composing with _equipment.Matrix carries the local placement into the equipment's frame,
        ' so Location and NormalVector follow the equipment when it moves or rotates.
        Dim matx As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(disp, rotation)
        CType(nozzle, Ingr.SP3D.Equipment.Middle.DistributionPort).Location = matx.Origin
        CType(nozzle, Ingr.SP3D.Equipment.Middle.DistributionPort).NormalVector = matx.XAxis
    End Sub


    Private Function CreateDatumPoint1() As BusinessObject

        Dim origin As New Position(0.0, 0.0, 0.0)
        ' The datum shape is created on the reference-geometry aspect at the local origin,
        ' oriented along the Z axis. It is then positioned through EvaluateDatumPoint1, so
        ' creation and updates use the same rule.
        Dim newObject = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, _
                                         AxisDirection.ZAxis, origin, False)
        Dim outputObject As BusinessObject
        outputObject = newObject

        EvaluateDatumPoint1(outputObject)
        Return outputObject

    End Function


    Private Sub EvaluateDatumPoint1(outputObject As BusinessObject)

        Dim shape As Ingr.SP3D.Equipment.Middle.GenericShape
        shape = outputObject

        ' The datum is always placed at the parent's origin. Because this relative position is
        ' fixed, re-evaluation only reasserts it and never depends on the dimension inputs.
        Dim relativePosition As New Position(0.0, 0.0, 0.0)
        SetChildPositonRelativeToParent(shape, relativePosition)


    End Sub


    ''' <summary>
    ''' Returns the arctangent of d in radians, in the open range -π/2 to π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double

        Return Math.Atan(d)


    End Function
    ''' <summary>
    ''' Required by ICustomWeightCG. EvaluateAssembly passes the occurrence here after the datum
    ''' point and cable port have been created or re-evaluated.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
