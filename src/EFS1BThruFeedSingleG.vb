' Builds the 3D shape and connection points of an equipment part from a catalog part and thirteen
' dimension inputs. ConstructOutputs draws the solids into the SimplePhysical aspect: an extruded
' body box, a hub cylinder, two bolts, two mount tabs, two stacked cover plates and a cover
' cylinder. EvaluateAssembly creates or re-places a datum point and two cable ports on the
' occurrence. Every piece is positioned by a 4x4 matrix that GetTransformationMatrix builds from a
' translation and Euler angles. The cable ports reuse the hub cylinder's local placement, and they
' depend on the _equipment field, which EvaluateAssembly sets before it calls them.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

<VariableOutputs()>
<CacheOption(CType(4, CacheOptionType))>
<SymbolVersion("1.0.0.0")>
Public Class EFS1BThruFeedSingleG : Inherits EquipmentAssemblyDefinition : Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the occurrence as an Equipment and is reassigned at the start of every
    ''' EvaluateAssembly. The cable port methods read its part number and placement matrix, so they
    ''' only work after that assignment.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Input 1 is the catalog part; the dimension inputs follow at indices 2 to 14, each with a
    ''' name, a label and a default value.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Halved to give the radius of both bolt cylinders, 0.004365625 with the default.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble

    ''' <summary>
    ''' Bolt1 sits at +DimBoltH in Y and Bolt2 at −DimBoltH.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble

    ''' <summary>
    ''' Each bolt sits at half this spacing, +DimBoltV/2 for Bolt1 and −DimBoltV/2 for Bolt2, so the
    ''' bolts are diagonally opposite (±0.0746125 by default).
    ''' </summary>
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble

    ''' <summary>
    ''' The body box ends at x = −DimDep, and the cover pieces are offset from that plane.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0635)>
    Public DimDep As InputDouble

    ''' <summary>
    ''' Always scaled by 1.25 before use: halved, it gives the hub radius, and it also widens the
    ''' mount tabs.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)>
    Public DimHubD As InputDouble

    ''' <summary>
    ''' Shared X offset of the hub cylinder and both cable ports.
    ''' </summary>
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)>
    Public DimHubDist As InputDouble

    ''' <summary>
    ''' Added twice to DimLen for the hub length and the port spacing; multiplied by 1.25, it gives
    ''' the mount tab extrusion.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble

    ''' <summary>
    ''' Extrusion depth of the body box; the box's near face is set back from the origin by DimDep −
    ''' DimInDep.
    ''' </summary>
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.053975)>
    Public DimInDep As InputDouble

    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)>
    Public DimLen As InputDouble

    ''' <summary>
    ''' Serves as both the bolt length and the mount tab thickness; the bolts are drawn only when it
    ''' is positive.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)>
    Public DimMThk As InputDouble

    ''' <summary>
    ''' Only fractions of it are used: a quarter for each cover plate and a half for the cover
    ''' cylinder.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)>
    Public DimSThk As InputDouble

    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble

    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)>
    Public DimWid As InputDouble

    ''' <summary>
    ''' EvaluateAssembly maintains outputs 1 to 3 (the datum point and the two cable ports) with the
    ''' same create-or-update pattern.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs stores its solids here under fixed string keys.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Turns Euler angles into a unit quaternion, expands it into a rotation, and appends the
    ''' translation as the last row of entries. The declaration has no return type, so the function
    ''' returns Object; ConstructOutputs assigns the result to Matrix4X4 variables, and the port
    ''' methods cast it with CType.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Half angles feed the standard quaternion formula, with X as roll, Y as pitch and Z as
        ' yaw, composed in Z-Y-X order.
        Dim s2 As Double = Math.Sin(eulerAngles.Y / 2.0)
        Dim c2 As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim s3 As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim c3 As Double = Math.Cos(eulerAngles.Z / 2.0)
        Dim s1 As Double = Math.Sin(eulerAngles.X / 2.0)
        Dim c1 As Double = Math.Cos(eulerAngles.X / 2.0)

        ' Example: angles (0, π, 0) give s2 = 1 and c2 = 0, so x = z = w = 0 and y = 1; entries 0
        ' and 10 become −1 and entry 5 becomes 1, which is a half-turn about Y that negates X and
        ' Z.
        Dim c2c3 As Double = c2 * c3
        Dim s2s3 As Double = s2 * s3
        Dim x As Double = s1 * c2c3 - c1 * s2s3
        Dim y As Double = c1 * s2 * c3 + s1 * c2 * s3
        Dim z As Double = c1 * c2 * s3 - s1 * s2 * c3
        Dim w As Double = c1 * c2c3 + s1 * s2s3

        ' Entries 0–2, 4–6 and 8–10 receive the images of the X, Y and Z axes. For (0, π/2, 0),
        ' entry 2 is −1 and entry 8 is +1.
        Dim matrix As New Matrix4X4()
        matrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        matrix.SetIndexValue(1, 2.0 * x * y + 2.0 * w * z)
        matrix.SetIndexValue(2, 2.0 * x * z - 2.0 * w * y)
        matrix.SetIndexValue(3, 0.0)
        matrix.SetIndexValue(4, 2.0 * x * y - 2.0 * w * z)
        matrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        matrix.SetIndexValue(6, 2.0 * y * z + 2.0 * w * x)
        matrix.SetIndexValue(7, 0.0)
        matrix.SetIndexValue(8, 2.0 * x * z + 2.0 * w * y)
        matrix.SetIndexValue(9, 2.0 * y * z - 2.0 * w * x)
        matrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        matrix.SetIndexValue(11, 0.0)
        ' Entries 3, 7 and 11 are 0 and entry 15 is 1, so the result is an affine transform with
        ' no projective part.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1.0)

        Return matrix

    End Function


    ''' <summary>
    ''' Each block first tests that the piece's size is positive, then builds the piece in local
    ''' coordinates, moves it with a matrix from GetTransformationMatrix and stores it in
    ''' SimplePhysical. A zero or negative dimension therefore just leaves that piece out.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        Try
            ' SetActiveMatrix gets a fresh Matrix4X4 before every shape, so no placement carries
            ' over between shapes; each shape is placed only by its own Transform call.
            Dim symbolGeometryHelper As New SymbolGeometryHelper()
            Dim translationVector As Vector
            Dim rotationVector As Vector
            Dim enclosureTransform As Matrix4X4 = New Matrix4X4()
            Dim mountTransform As Matrix4X4 = New Matrix4X4()
            Dim scTransform As Matrix4X4 = New Matrix4X4()

            ' DimDep − (DimDep − DimInDep) reduces to DimInDep. With defaults, the set-back is
            ' 0.0635 − 0.053975 = 0.009525 and the extrusion is 0.053975, so after the half-turn
            ' the body runs from x = −0.009525 to x = −0.0635, ending at −DimDep.
            If ((DimDep.Value - (DimDep.Value - DimInDep.Value)) > 0) Then

                translationVector = New Vector(-(DimDep.Value - DimInDep.Value), 0.0, 0.0)
                rotationVector = New Vector(0.0, Math.PI, 0.0)
                enclosureTransform = GetTransformationMatrix(translationVector, rotationVector)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' The rectangle lies in the local Y-Z plane and is centred on the origin; the
                ' fifth point repeats the first to close the LineString3d.
                Dim box As Collection(Of Position) = New Collection(Of Position)()
                box.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                box.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                box.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                box.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                box.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))

                ' The rectangle is extruded along local +X and capped. The half-turn about Y
                ' negates X and Z, and because the rectangle is symmetric in Z, only the extrusion
                ' direction changes, to −X.
                Dim bodyBox1 As Geometry3d = New Projection3d(New LineString3d(box), New Vector(1.0, 0.0, 0.0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                bodyBox1.Transform(enclosureTransform)
                SimplePhysical.Outputs("BodyBox1") = bodyBox1

            End If

            ' The hub length is DimLen + 2·DimHubH (0.17065625 by default) and the radius is
            ' 1.25·DimHubD/2 (0.0079375). The translation matches the one EvaluateCablePort1 uses,
            ' while port 2 sits at the negated z.
            If ((DimLen.Value + (2 * DimHubH.Value)) > 0) Then

                translationVector = New Vector(-DimHubDist.Value, 0.0, ((DimLen.Value + (2 * DimHubH.Value)) / 2))
                rotationVector = New Vector(0.0, Math.PI / 2, 0.0)
                enclosureTransform = GetTransformationMatrix(translationVector, rotationVector)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Enclosure - Physical - Hub
                Dim hubCylinder1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2, DimLen.Value + (2 * DimHubH.Value))
                hubCylinder1.Transform(enclosureTransform)
                SimplePhysical.Outputs("HubCylinder1") = hubCylinder1

            End If

            ' Zero translation and zero angles give w = 1 and x = y = z = 0, which is an identity
            ' matrix, so the products with mountTransform below leave the bolt and tab transforms
            ' unchanged.
            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            mountTransform = GetTransformationMatrix(translationVector, rotationVector)

            ' Both bolt cylinders are DimMThk long.
            If (DimMThk.Value > 0) Then
                ' Mount - Physical - Bolt1
                translationVector = New Vector(0.0, DimBoltH.Value, DimBoltV.Value / 2)
                rotationVector = New Vector(0.0, Math.PI, 0.0)
                enclosureTransform = GetTransformationMatrix(translationVector, rotationVector)
                enclosureTransform = mountTransform * enclosureTransform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim bolt1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                bolt1.Transform(enclosureTransform)
                SimplePhysical.Outputs("Bolt1") = bolt1

            End If

            If (DimMThk.Value > 0) Then
                ' Mount - Physical - Bolt2
                translationVector = New Vector(0.0, -DimBoltH.Value, -DimBoltV.Value / 2)
                rotationVector = New Vector(0.0, Math.PI, 0.0)
                enclosureTransform = GetTransformationMatrix(translationVector, rotationVector)
                enclosureTransform = mountTransform * enclosureTransform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim bolt2 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                bolt2.Transform(enclosureTransform)
                SimplePhysical.Outputs("Bolt2") = bolt2

            End If

            ' This holds only for a positive DimHubH. With r = 1.25·DimHubD/2, the tab's
            ' half-width is (DimSW/2 + r)/2 and its centre is at y = (DimSW/2 − r)/2, so it spans
            ' y from −r to DimSW/2; a rotation about Y leaves Y unchanged. Defaults: centre
            ' 0.01825625, half-width 0.02619375, span −0.0079375 to 0.04445.
            If ((DimHubH.Value * 1.25) > 0) Then

                ' Mount - Physical - MountBox1
                translationVector = New Vector(-DimMThk.Value / 2, (DimSW.Value / 4) - ((DimHubD.Value * 1.25) / 4), (DimLen.Value / 2 + DimHubH.Value))
                rotationVector = New Vector(0.0, Math.PI / 2, 0.0)
                enclosureTransform = GetTransformationMatrix(translationVector, rotationVector)
                enclosureTransform = mountTransform * enclosureTransform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim box As Collection(Of Position) = New Collection(Of Position)()
                box.Add(New Position(0, -((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, -(DimMThk.Value / 2), False))
                box.Add(New Position(0, ((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, -(DimMThk.Value / 2), False))
                box.Add(New Position(0, ((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, (DimMThk.Value / 2), False))
                box.Add(New Position(0, -((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, (DimMThk.Value / 2), False))
                box.Add(New Position(0, -((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, -(DimMThk.Value / 2), False))

                Dim mountBox1 As Geometry3d = New Projection3d(New LineString3d(box), New Vector(1.0, 0.0, 0.0), (DimHubH.Value * 1.25), True)
                mountBox1.Transform(enclosureTransform)
                SimplePhysical.Outputs("MountBox1") = mountBox1

            End If

            ' Mirrors MountBox1 with the y centre and z negated and a rotation of −π/2 about Y, so
            ' this tab spans y from −DimSW/2 to +r at the port 2 end. Here entry 2 of the matrix
            ' is +1 and entry 8 is −1.
            If ((DimHubH.Value * 1.25) > 0) Then

                ' Mount - Physical - MountBox2
                translationVector = New Vector(-DimMThk.Value / 2, (-DimSW.Value / 4) + ((DimHubD.Value * 1.25) / 4), (-DimLen.Value / 2 - DimHubH.Value))
                rotationVector = New Vector(0.0, -(Math.PI / 2), 0.0)
                enclosureTransform = GetTransformationMatrix(translationVector, rotationVector)
                enclosureTransform = mountTransform * enclosureTransform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim box As Collection(Of Position) = New Collection(Of Position)()
                box.Add(New Position(0, -((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, -(DimMThk.Value / 2), False))
                box.Add(New Position(0, ((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, -(DimMThk.Value / 2), False))
                box.Add(New Position(0, ((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, (DimMThk.Value / 2), False))
                box.Add(New Position(0, -((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, (DimMThk.Value / 2), False))
                box.Add(New Position(0, -((DimSW.Value / 2) + ((DimHubD.Value * 1.25) / 2)) / 2, -(DimMThk.Value / 2), False))

                Dim mountBox2 As Geometry3d = New Projection3d(New LineString3d(box), New Vector(1.0, 0.0, 0.0), (DimHubH.Value * 1.25), True)
                mountBox2.Transform(enclosureTransform)
                SimplePhysical.Outputs("MountBox2") = mountBox2

            End If

            ' Identity again, so each cover piece is placed by its own transform alone.
            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            scTransform = GetTransformationMatrix(translationVector, rotationVector)

            ' Each cover plate is DimSThk/4 thick (0.0174625 by default). The first starts at x =
            ' −DimDep, where the body ends, and the half-turn carries its extrusion further along
            ' −X.
            If ((DimSThk.Value * 0.25) > 0) Then

                ' Surface Cover - Physical - SurfaceCoverBox1
                translationVector = New Vector(-DimDep.Value, 0.0, 0.0)
                rotationVector = New Vector(0.0, Math.PI, 0.0)
                enclosureTransform = GetTransformationMatrix(translationVector, rotationVector)
                enclosureTransform = scTransform * enclosureTransform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim box As Collection(Of Position) = New Collection(Of Position)()
                box.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                box.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                box.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                box.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                box.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))

                Dim surfaceCoverBox1 As Geometry3d = New Projection3d(New LineString3d(box), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                surfaceCoverBox1.Transform(enclosureTransform)
                SimplePhysical.Outputs("SurfaceCoverBox1") = surfaceCoverBox1

            End If

            ' The second plate starts DimSThk/4 further out, so it stacks on the first. It is
            ' scaled to 70% in both directions, giving 0.06223 by 0.090566875 with defaults.
            If ((DimSThk.Value * 0.25) > 0) Then

                ' Surface Cover - Physical - SurfaceCoverBox2
                translationVector = New Vector(-DimDep.Value - (DimSThk.Value * 0.25), 0.0, 0.0)
                rotationVector = New Vector(0.0, Math.PI, 0.0)
                enclosureTransform = GetTransformationMatrix(translationVector, rotationVector)
                enclosureTransform = scTransform * enclosureTransform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim box As Collection(Of Position) = New Collection(Of Position)()
                box.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                box.Add(New Position(0, (DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                box.Add(New Position(0, (DimSW.Value * 0.7) / 2, (DimLen.Value * 0.7) / 2, False))
                box.Add(New Position(0, -(DimSW.Value * 0.7) / 2, (DimLen.Value * 0.7) / 2, False))
                box.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))

                Dim surfaceCoverBox2 As Geometry3d = New Projection3d(New LineString3d(box), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                surfaceCoverBox2.Transform(enclosureTransform)
                SimplePhysical.Outputs("SurfaceCoverBox2") = surfaceCoverBox2

            End If

            ' The cylinder is DimSThk/2 long (0.034925 by default) with radius DimLen·0.1
            ' (0.012938125), placed from x = −DimDep − DimSThk/2.
            If ((DimSThk.Value * 0.5) > 0) Then

                ' Surface Cover - Physical - SurfaceCoverCylinder1
                translationVector = New Vector(-DimDep.Value - (DimSThk.Value * 0.5), 0.0, 0.0)
                rotationVector = New Vector(0.0, Math.PI, 0.0)
                enclosureTransform = GetTransformationMatrix(translationVector, rotationVector)
                enclosureTransform = scTransform * enclosureTransform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim surfaceCylinder1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimLen.Value * 0.2) / 2, (DimSThk.Value * 0.5))
                surfaceCylinder1.Transform(enclosureTransform)
                SimplePhysical.Outputs("SurfaceCylinder1") = surfaceCylinder1

            End If

            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            mountTransform = GetTransformationMatrix(translationVector, rotationVector)
            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            scTransform = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            mountTransform = GetTransformationMatrix(translationVector, rotationVector)
            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            scTransform = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            mountTransform = GetTransformationMatrix(translationVector, rotationVector)
            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            scTransform = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            mountTransform = GetTransformationMatrix(translationVector, rotationVector)
            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            scTransform = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            mountTransform = GetTransformationMatrix(translationVector, rotationVector)
            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            scTransform = GetTransformationMatrix(translationVector, rotationVector)

            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            mountTransform = GetTransformationMatrix(translationVector, rotationVector)
            translationVector = New Vector(0.0, 0.0, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            scTransform = GetTransformationMatrix(translationVector, rotationVector)

        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace intact.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' An output the user deleted is left alone. A missing output is created, and creating it also
    ''' places it. An existing output is re-placed only while the user has not taken control of its
    ''' behaviour. CanDeleteIndependently then follows that user-control flag, so only
    ''' user-controlled outputs can be deleted on their own.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        Try
            ' This must come first, because the cable port create and evaluate methods read
            ' _equipment.
            _equipment = Occurrence

            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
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

            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Runs last, after every output exists or has been re-placed.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Creates port number 1 on the equipment, using its part number, and ties the port
    ''' constraint's reference geometry to this output slot. The function name acts as the return
    ''' variable, and the new port is placed at once through EvaluateCablePort1.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        CreateCablePort1 = cablePort
        EvaluateCablePort1(CreateCablePort1)
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)

        ' This is an implicit conversion from BusinessObject, so an object that is not a CablePort
        ' throws here.
        Dim cablePort As CablePort = businessObject
        ' The placement type is set on every evaluation, not only at creation.
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        'CablePort - Placement
        Dim position As Position
        ' The same local point as the hub cylinder: (−0.01905, 0, 0.085328125) with defaults,
        ' rotated +π/2 about Y.
        Dim translationVector As Vector = New Vector(-DimHubDist.Value, 0.0, ((DimLen.Value + (2 * DimHubH.Value)) / 2))
        Dim rotationVector As Vector = New Vector(0.0, Math.PI / 2, 0.0)
        ' The equipment's matrix is applied on the left, so the port follows the occurrence. The
        ' resulting origin becomes the location and the transformed X axis becomes the normal.
        Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
        position = matrix.Origin
        cablePort.Location = position
        cablePort.NormalVector = matrix.XAxis

    End Sub

    ''' <summary>
    ''' Matches CreateCablePort1 except for port number 2 and the evaluator it calls.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        CreateCablePort2 = cablePort
        EvaluateCablePort2(CreateCablePort2)
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)

        Dim cablePort As CablePort = businessObject
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        'CablePort - Placement
        Dim position As Position
        ' Differs from port 1 only in the negated z, giving (−0.01905, 0, −0.085328125) by
        ' default; the rotation stays +π/2 rather than being mirrored.
        Dim translationVector As Vector = New Vector(-DimHubDist.Value, 0.0, ((-DimLen.Value - (2 * DimHubH.Value)) / 2))
        Dim rotationVector As Vector = New Vector(0.0, Math.PI / 2, 0.0)
        Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
        position = matrix.Origin
        cablePort.Location = position
        cablePort.NormalVector = matrix.XAxis

    End Sub

    ''' <summary>
    ''' Creates the named datum shape at the local origin with fixed aspect and axis codes, then
    ''' positions it through EvaluateDatumPoint1.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim position As Position = New Position(0, 0, 0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), position, False)
        CreateDatumPoint1 = shape
        EvaluateDatumPoint1(CreateDatumPoint1)
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        Dim shape As GenericShape = businessObject
        Dim position As Position = New Position(0, 0, 0)
        ' Runs on every evaluation, pinning the datum to the origin relative to its parent
        ' equipment.
        SetChildPositonRelativeToParent(shape, position)

    End Sub

    ''' <summary>
    ''' Returns radians in the open range −π/2 to π/2.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Called last by EvaluateAssembly with the occurrence, and also the ICustomWeightCG member of
    ''' this class.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

    ''' <summary>
    ''' Copies a PipePortDef's catalogue values into plain fields, one per property, when it is
    ''' constructed.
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
            ' Only termination class 5 fills FlangeProjection and SeatingDepth, taking them from
            ' the offset and depth values. Any other class sets both to 0, while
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
            ' The nominal pipe diameter is split into a numeric size and a separate units string.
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

End Class
