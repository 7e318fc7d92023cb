' Builds a parametric equipment symbol from thirteen dimension inputs. ConstructOutputs draws the
' physical aspect as extruded boxes, cylinders and a hexagonal prism: each is built in a local
' frame, then moved by a matrix from GetTransformationMatrix. Each part is guarded by a test that
' its size is positive and is left out of the aspect otherwise. EvaluateAssembly creates or
' refreshes a datum point and two cable ports. The port code reuses GetTransformationMatrix,
' multiplied by the equipment's own matrix, so the ports follow the equipment. EvaluateAssembly
' must store the occurrence in _equipment before any port method runs, since those methods read
' its part and matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The guards in ConstructOutputs decide which named outputs reach SimplePhysical, so the set of
''' outputs differs with the inputs; the numeric option and status values in these attributes are
''' used as given.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class EDSESThruFeedSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG


    ''' <summary>
    ''' Occurrence as Equipment, assigned at the start of EvaluateAssembly; the port methods read
    ''' its Part.PartNumber and Matrix, so it must be set before they run.
    ''' </summary>
    Private _equipment As Equipment

    'Equipment Input
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' The first argument of each input attribute fixes the input's position and the last is the
    ''' value used when none is supplied; all thirteen are read through .Value in ConstructOutputs
    ''' or the port methods.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> Public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> Public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> Public DimHubDist As InputDouble
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.060325)> Public DimSThk As InputDouble
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)> Public DimWid As InputDouble

    'Equipment Output
    <AssemblyOutput(1, "DatumPoint1"), _
    CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' The two cable ports are built in EvaluateAssembly rather than ConstructOutputs; port 1 sits
    ''' at the +Z end of the hub axis and port 2 at the mirrored −Z end.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), _
    CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), _
    CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort2 As AssemblyOutput

    'Equipment Physical Aspect
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Combines the half-angle sines and cosines of the three angles into a unit quaternion (W, X,
    ''' Y, Z), whose rotation terms fill entries 0–2, 4–6 and 8–10, with the translation in 12–14
    ''' and 1 in 15. No return type is declared, so callers convert the result to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim SY As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim CY As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim SZ As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim CZ As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim SX As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim CX As Double = System.Math.Cos(eulerAngles.X / 2)
        Dim CYCZ As Double = CY * CZ
        Dim SYSZ As Double = SY * SZ
        ' With angles (0, π, 0): SY = 1, CY = 0, SZ = SX = 0, CZ = CX = 1, so X = 1 and W = Y = Z
        ' = 0; entries 0, 5 and 10 become −1, 1, −1 and every other rotation entry 0, a half-turn
        ' about Y that negates X and Z.
        Dim Z As Double = SX * CYCZ - CX * SYSZ
        Dim X As Double = CX * SY * CZ + SX * CY * SZ
        Dim Y As Double = CX * CY * SZ - SX * SY * CZ
        Dim W As Double = CX * CYCZ + SX * SYSZ
        Dim TransformationMatrix As New Matrix4X4()

        ' With angles (0, π/2, 0): W = X ≈ 0.7071 and Y = Z = 0, so entries 0 and 10 are 0, entry
        ' 5 is 1, entry 2 is −1 and entry 8 is 1; Y stays fixed while X and Z trade places with
        ' one sign change.
        TransformationMatrix.SetIndexValue(0, W * W + Z * Z - X * X - Y * Y)
        TransformationMatrix.SetIndexValue(1, 2 * Z * X + 2 * W * Y)
        TransformationMatrix.SetIndexValue(2, 2 * Z * Y - 2 * W * X)
        TransformationMatrix.SetIndexValue(3, 0)
        TransformationMatrix.SetIndexValue(4, 2 * Z * X - 2 * W * Y)
        TransformationMatrix.SetIndexValue(5, W * W - Z * Z + X * X - Y * Y)
        TransformationMatrix.SetIndexValue(6, 2 * X * Y + 2 * W * Z)
        TransformationMatrix.SetIndexValue(7, 0)
        TransformationMatrix.SetIndexValue(8, 2 * Z * Y + 2 * W * X)
        TransformationMatrix.SetIndexValue(9, 2 * X * Y - 2 * W * Z)
        TransformationMatrix.SetIndexValue(10, W * W - Z * Z - X * X + Y * Y)
        TransformationMatrix.SetIndexValue(11, 0)
        ' The translation sits in its own block, so it is applied after the rotation: a point at
        ' the local origin lands exactly on the translation, which the port methods rely on when
        ' they read Origin.
        TransformationMatrix.SetIndexValue(12, translation.X)
        TransformationMatrix.SetIndexValue(13, translation.Y)
        TransformationMatrix.SetIndexValue(14, translation.Z)
        TransformationMatrix.SetIndexValue(15, 1)

        Return TransformationMatrix
    End Function

    ''' <summary>
    ''' Each part follows one pattern: set translation and angles, build FirstTransformationMatrix,
    ''' reset the helper's active matrix, build the primitive at the local origin, transform it and
    ''' store it under a fixed name in SimplePhysical.Outputs. translation, eulerAngles and
    ''' FirstTransformationMatrix are reused, so every block assigns all three before use.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try

            'Symbol Geometry
            ' create geometry ("physical aspects")

            '-------------------------------------------------------------
            '   ConstructOutputs method
            '-------------------------------------------------------------
            '   ConstructOutputs method used to construct each symbol
            '   member part with respect to local coordinate system.
            '-------------------------------------------------------------
            ' Set the output for symbol
            '   This code will not look for user inputs at Rule time nor
            '   perform error checking for negative or zero values.

            'This section defines and uses the Symbol Helper
            Dim oSymGeomHelper As New SymbolGeometryHelper
            Dim translation As Vector
            Dim eulerAngles As Vector

            '1st Transformation Matrix to account for the 90 deg placement
            'to the right and moved right to account for the depth.
            Dim FirstTransformationMatrix As New Matrix4X4
            Dim MountTransformationMatrix As New Matrix4X4
            ' Rebuilt from zero inputs before the surface parts, so like the mount matrix its
            ' products leave each surface placement unchanged.
            Dim SurfaceTransformationMatrix As New Matrix4X4

            Dim swIF As BusinessObject
            Dim p As List(Of Position)
            Dim p1 As Collection(Of Position)
            Dim g3D As Geometry3d

            '-------------------------------------------------------------
            '  Enclosure Start
            '-------------------------------------------------------------
            'Projected Box on Right side of cylinders to represent the outside box.
            ' Base plate is on the X-Y plane.
            'The symbolization will have a local coordinate system with:
            ' Base plate face at 0
            ' - Y Centered in the Y translation.
            ' - Z Centered in the Y translation.
            If (DimDep.Value - (DimDep.Value - DimInDep.Value) > 0) Then
                ' The guard and the extrusion length both reduce to DimInDep: with defaults
                ' 0.0777875 − (0.0777875 − 0.0682625) = 0.0682625. The translation is the wall
                ' gap, −0.009525, and after the half-turn the DimWid × DimLen rectangle extrudes
                ' toward −X from −0.009525 to −0.0777875, which is −DimDep, where the surface
                ' cover begins.
                translation = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                ' A fresh matrix is set on the helper before each part so that placement comes
                ' only from the Transform call on the result.
                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                p1 = New Collection(Of Position)()
                ' The five points close the rectangle by repeating the first corner; it is
                ' symmetric in Y and Z, so the half-turn's sign change on Z does not move it.
                p1.Add(New Position(0, (-DimWid.Value / 2), (-DimLen.Value / 2), False))
                p1.Add(New Position(0, (DimWid.Value / 2), (-DimLen.Value / 2), False))
                p1.Add(New Position(0, (DimWid.Value / 2), (DimLen.Value / 2), False))
                p1.Add(New Position(0, (-DimWid.Value / 2), (DimLen.Value / 2), False))
                p1.Add(New Position(0, (-DimWid.Value / 2), (-DimLen.Value / 2), False))
                g3D = New Projection3d(New LineString3d(p1), New Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("BodyBox1") = g3D
            End If

            '-------------------------------------------------------------
            '  Hubs Start
            '-------------------------------------------------------------
            'Hub Cylinder on the left and the right to represent the hubs.
            ' Base plate is on the X-Y plane.
            'The symbolization will have a local coordinate system with:
            ' Base plate face at 0
            ' - Y Centered at the Y translation.
            ' - Z Centered at the Z translation.
            If (DimLen.Value + 2 * DimHubH.Value > 0) Then
                ' The hub spans the enclosure length plus one hub height at each end, 0.12938125 +
                ' 2 × 0.0206375 = 0.17065625 with defaults, and is offset half that, 0.085328125,
                ' along Z and DimHubDist along −X. EvaluateCablePort1 repeats this translation and
                ' angle, so the two must be changed together to keep the port on this cylinder.
                translation = New Vector(-DimHubDist.Value, 0, ((DimLen.Value + 2 * DimHubH.Value) / 2))
                eulerAngles = New Vector(0, (Math.PI / 2), 0)

                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)

                ' Radius is 1.25 times half the hub diameter: 0.0127 × 1.25 / 2 = 0.0079375 with
                ' defaults.
                g3D = oSymGeomHelper.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2, DimLen.Value + 2 * DimHubH.Value)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("HubCylinder1") = g3D
            End If

            ' Zero angles give every sine 0 and cosine 1, so W = 1 and X = Y = Z = 0.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            ' Zero translation and zero angles give the identity, so the MountTransformationMatrix products below
            ' leave each matrix unchanged.
            MountTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)

            If (DimMThk.Value > 0) Then
                ' Bolt1 and Bolt2 sit at diagonally opposite offsets in the Y-Z plane, (0.0333375,
                ' 0.0746125) and its negative with defaults; each is DimMThk long with radius
                ' DimBoltDia / 2 = 0.004365625, and both are skipped when DimMThk is not positive.
                translation = New Vector(0, DimBoltH.Value, (DimBoltV.Value / 2))
                eulerAngles = New Vector(0, Math.PI, 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)

                '3rd Transformation Matrix to combine all other matrices
                FirstTransformationMatrix = MountTransformationMatrix * FirstTransformationMatrix
                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                g3D = oSymGeomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("Bolt1") = g3D
            End If

            If (DimMThk.Value > 0) Then
                translation = New Vector(0, -DimBoltH.Value, -(DimBoltV.Value / 2))
                eulerAngles = New Vector(0, Math.PI, 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                '3rd Transformation Matrix to combine all other matrices
                FirstTransformationMatrix = MountTransformationMatrix * FirstTransformationMatrix
                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                g3D = oSymGeomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("Bolt2") = g3D
            End If
            '-------------------------------------------------------------
            '  Mounts Start
            '-------------------------------------------------------------
            'Projected Box on the left and right near the center to represent the mounting tabs.
            ' Base plate is on the X-Y plane.
            'The symbolization will have a local coordinate system with:
            ' Base plate face at 0
            ' - Y Centered at the Y translation.
            ' - Z Centered at the Z translation.
            If (DimHubH.Value * 1.25 > 0) Then
                ' The Y centre DimSW/4 − 1.25·DimHubD/4 and half-width (DimSW/2 +
                ' 1.25·DimHubD/2)/2 make the tab reach from −1.25·DimHubD/2 to DimSW/2; with
                ' defaults centre 0.01825625 and half-width 0.02619375 give Y from −0.0079375, the
                ' hub radius, to 0.04445. The guard holds exactly when DimHubH > 0.
                translation = New Vector(-DimMThk.Value / 2, (DimSW.Value / 4) - ((DimHubD.Value * 1.25) / 4), (DimLen.Value / 2) + (DimHubH.Value))
                eulerAngles = New Vector(0, (Math.PI / 2), 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                '3rd Transformation Matrix to combine all other matrices
                FirstTransformationMatrix = MountTransformationMatrix * FirstTransformationMatrix
                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                p1 = New Collection(Of Position)()
                p1.Add(New Position(0, -(((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), (-DimMThk.Value / 2), False))
                p1.Add(New Position(0, ((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, (-DimMThk.Value / 2), False))
                p1.Add(New Position(0, ((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, (DimMThk.Value / 2), False))
                p1.Add(New Position(0, -(((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), (DimMThk.Value / 2), False))
                p1.Add(New Position(0, -(((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), (-DimMThk.Value / 2), False))
                ' Extrusion depth is 1.25 × DimHubH, 0.025796875 with defaults; the profile's
                ' ±DimMThk/2 in Z is turned onto X by the quarter-turn and, with the −DimMThk/2
                ' offset, spans X from −DimMThk to 0.
                g3D = New Projection3d(New LineString3d(p1), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("MountBox1") = g3D
            End If

            If (DimHubH.Value * 1.25 > 0) Then
                ' Mirror of MountBox1: the Y and Z offsets are negated and the angle is −π/2, so Y
                ' runs from −DimSW/2 to 1.25·DimHubD/2, −0.04445 to 0.0079375 with defaults, at
                ' the −Z end.
                translation = New Vector(-DimMThk.Value / 2, (-DimSW.Value / 4) + ((DimHubD.Value * 1.25) / 4), (-DimLen.Value / 2) - (DimHubH.Value))
                eulerAngles = New Vector(0, (-Math.PI / 2), 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                '3rd Transformation Matrix to combine all other matrices
                FirstTransformationMatrix = MountTransformationMatrix * FirstTransformationMatrix
                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                p1 = New Collection(Of Position)()
                p1.Add(New Position(0, -(((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), (-DimMThk.Value / 2), False))
                p1.Add(New Position(0, ((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, (-DimMThk.Value / 2), False))
                p1.Add(New Position(0, ((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, (DimMThk.Value / 2), False))
                p1.Add(New Position(0, -(((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), (DimMThk.Value / 2), False))
                p1.Add(New Position(0, -(((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2), (-DimMThk.Value / 2), False))
                g3D = New Projection3d(New LineString3d(p1), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("MountBox2") = g3D
            End If
            '-------------------------------------------------------------
            '  Surface Start
            '-------------------------------------------------------------
            'Projected Box on Right side of cylinders to represent the outside box.
            ' Base plate is on the X-Y plane.
            'The symbolization will have a local coordinate system with:
            ' Base plate face at 0
            ' - Y Centered in the Y translation.
            ' - Z Centered in the Y translation.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            SurfaceTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)

            ' Every surface guard reduces to DimSThk > 0, since each multiplies it by a positive
            ' factor. The boxes and prism stack outward from −DimDep toward −X in fractions of
            ' DimSThk: SurfaceCoverBox1 covers 0 to 0.25, the hexagon 0.25 to 0.6,
            ' SurfaceCoverBox2 0.8 to 0.85 and SurfaceCoverBox3 0.8 to 1.0.
            If (DimSThk.Value * 0.25 > 0) Then
                translation = New Vector(-DimDep.Value, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                FirstTransformationMatrix = SurfaceTransformationMatrix * FirstTransformationMatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                p1 = New Collection(Of Position)()
                p1.Add(New Position(0, (-DimSW.Value / 2), (-DimLen.Value / 2), False))
                p1.Add(New Position(0, (DimSW.Value / 2), (-DimLen.Value / 2), False))
                p1.Add(New Position(0, (DimSW.Value / 2), (DimLen.Value / 2), False))
                p1.Add(New Position(0, (-DimSW.Value / 2), (DimLen.Value / 2), False))
                p1.Add(New Position(0, (-DimSW.Value / 2), (-DimLen.Value / 2), False))
                ' With defaults the cover is 0.0889 by 0.12938125 and 0.25 × 0.060325 = 0.01508125
                ' deep, so it ends at −0.0777875 − 0.01508125 = −0.09286875.
                g3D = New Projection3d(New LineString3d(p1), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox1") = g3D
            End If

            If (DimSThk.Value * 0.05 > 0) Then
                ' The Z offset DimSW × 0.6 / 4 = 0.013335 with defaults equals the profile's Z
                ' half-extent, so the box runs from Z = 0 to 0.02667 and sits on one side of the
                ' axis; its Y width is only DimSW × 0.05 = 0.004445.
                translation = New Vector(-DimDep.Value - (DimSThk.Value * 0.8), 0, (DimSW.Value * 0.6 / 4))
                eulerAngles = New Vector(0, Math.PI, 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                FirstTransformationMatrix = SurfaceTransformationMatrix * FirstTransformationMatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                p1 = New Collection(Of Position)()
                p1.Add(New Position(0, (-DimSW.Value * 0.05 / 2), (-(DimSW.Value * 0.6 / 2) / 2), False))
                p1.Add(New Position(0, (DimSW.Value * 0.05 / 2), (-(DimSW.Value * 0.6 / 2) / 2), False))
                p1.Add(New Position(0, (DimSW.Value * 0.05 / 2), (DimSW.Value * 0.6 / 2 / 2), False))
                p1.Add(New Position(0, (-DimSW.Value * 0.05 / 2), (DimSW.Value * 0.6 / 2 / 2), False))
                p1.Add(New Position(0, (-DimSW.Value * 0.05 / 2), (-(DimSW.Value * 0.6 / 2) / 2), False))
                g3D = New Projection3d(New LineString3d(p1), New Vector(1, 0, 0), DimSThk.Value * 0.05, True)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox2") = g3D
            End If

            If (DimSThk.Value * 0.2 > 0) Then
                translation = New Vector(-DimDep.Value - (DimSThk.Value * 0.8), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                FirstTransformationMatrix = SurfaceTransformationMatrix * FirstTransformationMatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                p1 = New Collection(Of Position)()
                ' Profile is DimSW × 0.125 wide in Y and DimSW × 0.48 long in Z, 0.0111125 by
                ' 0.042672 with defaults; its far face at −DimDep − DimSThk, −0.1381125 with
                ' defaults, is the farthest reach of the surface boxes.
                p1.Add(New Position(0, (-DimSW.Value * 0.25 / 2 / 2), (-(DimSW.Value * 0.48) / 2), False))
                p1.Add(New Position(0, (DimSW.Value * 0.25 / 2 / 2), (-(DimSW.Value * 0.48) / 2), False))
                p1.Add(New Position(0, (DimSW.Value * 0.25 / 2 / 2), (DimSW.Value * 0.48 / 2), False))
                p1.Add(New Position(0, (-DimSW.Value * 0.25 / 2 / 2), (DimSW.Value * 0.48 / 2), False))
                p1.Add(New Position(0, (-DimSW.Value * 0.25 / 2 / 2), (-(DimSW.Value * 0.48) / 2), False))
                g3D = New Projection3d(New LineString3d(p1), New Vector(1, 0, 0), DimSThk.Value * 0.2, True)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("SurfaceCoverBox3") = g3D
            End If

            If (DimSThk.Value * 0.2 > 0) Then
                translation = New Vector(-DimDep.Value - (DimSThk.Value * 0.6), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                FirstTransformationMatrix = SurfaceTransformationMatrix * FirstTransformationMatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' Radius is DimSW / 4 = 0.022225 and length 0.2 × DimSThk = 0.012065 with
                ' defaults, placed 0.6 × DimSThk beyond DimDep.
                g3D = oSymGeomHelper.CreateCylinder(OccurrenceConnection, (DimSW.Value * 0.5) / 2, DimSThk.Value * 0.2)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("SurfaceCylinder1") = g3D
            End If

            If (DimSThk.Value * 0.35 > 0) Then
                translation = New Vector(-DimDep.Value - (DimSThk.Value * 0.25), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                FirstTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
                FirstTransformationMatrix = SurfaceTransformationMatrix * FirstTransformationMatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4)
                p1 = New Collection(Of Position)()
                ' The seven points trace a regular hexagon of circumradius r = 0.35 × DimLen,
                ' about 0.0452834 with defaults: corners at Z = ±r on the axis and at (±r·sin60°,
                ' ±r/2), with the last point repeating the first to close it; across the flats it
                ' is 2·r·sin60°, about 0.078433, wide in Y.
                p1.Add(New Position(0, 0, (-DimLen.Value * 0.35)))
                p1.Add(New Position(0, -Math.Sin(Math.PI / 3) * (DimLen.Value * 0.35), (-DimLen.Value * 0.35 / 2)))
                p1.Add(New Position(0, -Math.Sin(Math.PI / 3) * (DimLen.Value * 0.35), (DimLen.Value * 0.35 / 2)))
                p1.Add(New Position(0, 0, (DimLen.Value * 0.35)))
                p1.Add(New Position(0, Math.Sin(Math.PI / 3) * (DimLen.Value * 0.35), (DimLen.Value * 0.35 / 2)))
                p1.Add(New Position(0, Math.Sin(Math.PI / 3) * (DimLen.Value * 0.35), (-DimLen.Value * 0.35 / 2)))
                p1.Add(New Position(0, 0, (-DimLen.Value * 0.35)))
                g3D = New Projection3d(New LineString3d(p1), New Vector(1, 0, 0), DimSThk.Value * 0.35, True)
                g3D.Transform(FirstTransformationMatrix)
                SimplePhysical.Outputs("SurfaceHexagonalSolid1") = g3D
            End If

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            SurfaceTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            SurfaceTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            SurfaceTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            SurfaceTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            SurfaceTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            MountTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            SurfaceTransformationMatrix = GetTransformationMatrix(translation, eulerAngles)

        Catch ex As Exception
            ' Throw with no argument rethrows the caught exception with its original stack trace,
            ' so the caller sees the same failure.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs on each recompute. _equipment is assigned before any output is touched because the
    ''' Create and Evaluate port methods read it.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            'Do all the common calculations here.
            _equipment = Occurrence

            ' To avoid re-creating all the outputs each time any property of the assembly
            ' is modified, only the outputs that have been deleted (by the user) are recreated.
            ' 2 scenarios are present because deletion is handled differently in Smart 3D, based on
            ' whether the output is "independently deleteable" or not.

            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A missing output is built by its Create method, which itself calls the matching
                ' Evaluate, so a new output is placed in one step; an existing one is re-placed
                ' only while its behavior is not user-controlled, which keeps the user's own
                ' edits.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Recomputed on every pass, so an output is independently deletable exactly while
                ' its behavior is under user control.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' The cable ports follow the same create-or-refresh rule as the datum point.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            EvaluateWeightCG(MyBase.Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Holds a copy of a PipePortDef's values in plain fields, filled once by the constructor.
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

        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take the socket values only for the Socket
            ' termination class and are 0 for every other class, whereas
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are copied for all
            ' classes.
            If pipePortDef.TerminationClass = DisciplineTerminationClass.Socket Then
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
            ' The nominal pipe diameter is split into its size and its unit fields.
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

#Region "Nozzle Outputs"

    ''' <summary>
    ''' Builds port index 1 for the equipment's catalog part number and places it through
    ''' EvaluateCablePort1 before returning, so EvaluateAssembly receives a positioned port.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim CablePort1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        TryCast(CablePort1, GenericPort).PortConstraint.ReferenceGeometry = Me.CablePort1.Output

        Dim businessObject As BusinessObject = CablePort1

        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim CablePort1 As CablePort = DirectCast(businessObject, CablePort)
        TryCast(CablePort1, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Same translation and angle as HubCylinder1, so the port lies on that cylinder's local
        ' placement: (−0.01905, 0, 0.085328125) with defaults.
        Dim translation As Vector = New Vector(-(DimHubDist.Value), 0, ((DimLen.Value + (2 * DimHubH.Value)) / 2))
        Dim eulerAngles As Vector = New Vector(0, (Math.PI / 2), 0)
        ' Multiplying by _equipment.Matrix carries the local hub placement into the equipment's
        ' placement, so the port moves with the equipment; CType is needed because
        ' GetTransformationMatrix returns an undeclared type. Origin is the transformed
        ' translation and the normal is the product's X axis.
        Dim FirstTransformationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        TryCast(CablePort1, DistributionPort).Location = FirstTransformationMatrix.Origin
        TryCast(CablePort1, DistributionPort).NormalVector = FirstTransformationMatrix.XAxis

    End Sub

    Private Function CreateCablePort2() As BusinessObject
        Dim CablePort2 As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        TryCast(CablePort2, GenericPort).PortConstraint.ReferenceGeometry = Me.CablePort2.Output

        Dim businessObject As BusinessObject = CablePort2

        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim CablePort2 As CablePort = DirectCast(businessObject, CablePort)

        TryCast(CablePort2, GenericPort).PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Mirror of port 1: only the Z offset is negated, −0.085328125 with defaults, while the
        ' angle stays π/2, so both ports get the same normal before the equipment matrix is
        ' applied.
        Dim translation As Vector = New Vector(-(DimHubDist.Value), 0, ((-DimLen.Value - (2 * DimHubH.Value)) / 2))
        Dim eulerAngles As Vector = New Vector(0, (Math.PI / 2), 0)
        Dim SecondTransformationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        TryCast(CablePort2, DistributionPort).Location = SecondTransformationMatrix.Origin
        TryCast(CablePort2, DistributionPort).NormalVector = SecondTransformationMatrix.XAxis
    End Sub
#End Region

#Region "Datum Outputs"
    ''' <summary>
    ''' Creates the datum shape at the local origin with the aspect and axis values used as given,
    ''' then applies EvaluateDatumPoint1 so creation and refresh share one placement rule.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim translation As Position = New Position(0, 0, 0)
        Dim DatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), translation, False)

        Dim businessObject As BusinessObject = DatumPoint1

        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim DatumPoint1 As GenericShape = DirectCast(businessObject, GenericShape)

        Dim translation As Position = New Position(0, 0, 0)
        ' Keeps the datum at its parent's origin each time EvaluateAssembly refreshes it.
        SetChildPositonRelativeToParent(DatumPoint1, translation)
    End Sub
#End Region


    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function


#Region "Custom Weight And CG"
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

End Class
