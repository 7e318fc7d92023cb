' Builds the physical shape and two connection outputs of an enclosure symbol from thirteen
' dimension inputs plus a catalog part. ConstructOutputs creates the body, a hub cylinder, two
' bolts, two mount boxes and two mirrored sets of surface-cover boxes and cylinders. Each piece is
' a profile or cylinder placed by a matrix from GetTransformationMatrix and stored by name in the
' SimplePhysical aspect. Each piece is skipped when the value that sets its extrusion or cylinder
' length is not positive. EvaluateAssembly separately creates or refreshes a datum point and a
' cable port, and it must set the equipment field first because the port methods read that
' object's part and matrix.
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle


''' <summary>
''' Dead-end enclosure with one body and one hub. Has 2 mounting bolts.
''' </summary>
<CacheOption(CacheOptionType.NonCached)> _
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class EDS1BDeadEndTwoG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Private members"
    ''' <summary>
    ''' Set at the start of EvaluateAssembly from Occurrence, then read by CreateCablePort1 and
    ''' EvaluateCablePort1 for the part number and world matrix, so those methods only work after
    ''' that assignment.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Symbol Inputs"

    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Half of this value is the radius of both bolt cylinders.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> _
    Public DimBoltDia As InputDouble

    ''' <summary>
    ''' Used as a signed Y offset: Bolt1 sits at +DimBoltH and Bolt2 at -DimBoltH.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> _
    Public DimBoltH As InputDouble

    ''' <summary>
    ''' Half of this is the signed Z offset of the bolts, +DimBoltV/2 for Bolt1 and -DimBoltV/2 for
    ''' Bolt2, which puts the two bolts on opposite corners.
    ''' </summary>
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> _
    Public DimBoltV As InputDouble

    ''' <summary>
    ''' Sets where the surface-cover pieces start along -X, and with DimInDep it sets the body's
    ''' offset, DimDep - DimInDep.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> _
    Public DimDep As InputDouble

    ''' <summary>
    ''' Scaled by 1.25 everywhere it is used: for the hub cylinder diameter and to widen Mount Box
    ''' 2.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> _
    Public DimHubD As InputDouble

    ''' <summary>
    ''' Negative X offset shared by the hub cylinder and the cable port location.
    ''' </summary>
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> _
    Public DimHubDist As InputDouble

    ''' <summary>
    ''' Adds to the hub cylinder length, pushes both mount boxes out in Z, and times 1.25 is the
    ''' mount box extrusion.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> _
    Public DimHubH As InputDouble

    ''' <summary>
    ''' The body box's extrusion depth, and its guard reduces to DimInDep &gt; 0.
    ''' </summary>
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> _
    Public DimInDep As InputDouble

    ''' <summary>
    ''' Body and surface-cover profile height in Z; the surface cylinders take 20% of it as
    ''' diameter.
    ''' </summary>
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> _
    Public DimLen As InputDouble

    ''' <summary>
    ''' Bolt cylinder length and the Z thickness of both mount box profiles; also shifts the mount
    ''' boxes by half of it in -X.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> _
    Public DimMThk As InputDouble

    ''' <summary>
    ''' Only fractions are used: 0.25 for each cover box extrusion and 0.5 for each cover cylinder
    ''' length.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)> _
    Public DimSThk As InputDouble

    ''' <summary>
    ''' Surface cover width in Y, and the base for both mount box widths.
    ''' </summary>
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> _
    Public DimSW As InputDouble

    ''' <summary>
    ''' Body width in Y; with DimSW it fixes the Y shift between the left and right surface-cover
    ''' sets.
    ''' </summary>
    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)> _
    Public DimWid As InputDouble

#End Region

#Region "Symbol Outputs"

    ''' <summary>
    ''' Built in EvaluateAssembly through CreateDatumPoint1, not in ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.CustomPropertyNone)> _
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Built in EvaluateAssembly as a CablePort; its location comes from the dimension inputs and
    ''' the equipment matrix.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CustomPropertyLast)> _
    Public CablePort1 As AssemblyOutput

#End Region

#Region "Symbol Aspects"

    ''' <summary>
    ''' Receives every geometry piece from ConstructOutputs under a distinct output name.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

#End Region

    ''' <summary>
    ''' Calculates the quaternion-based transformation matrix
    ''' </summary>
    ''' <returns>4x4 Transformation matrix</returns>
    Private Function GetTransformationMatrix(ByVal translation As Vector, _
                                             ByVal eulerAngles As Vector)
        'orientation
        Dim s1 As Double = Math.Sin(eulerAngles.Y / 2.0)
        ' Half-angles: Y goes to s1/c1, Z to s2/c2 and X to s3/c3, so the vector's components are
        ' not consumed in X, Y, Z order.
        Dim c1 As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim s2 As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim c2 As Double = Math.Cos(eulerAngles.Z / 2.0)
        Dim s3 As Double = Math.Sin(eulerAngles.X / 2.0)
        Dim c3 As Double = Math.Cos(eulerAngles.X / 2.0)

        ' Shared products reused by q0 and q5 below.
        Dim q1 As Double = (c1 * c2)
        Dim q2 As Double = (s1 * s2)

        ' Quaternion terms. With all angles zero, every sine is 0 and every cosine 1, so q5 = 1
        ' and q0 = q3 = q4 = 0, which gives an identity rotation below.
        Dim q0 As Double = (s3 * q1 - c3 * q2)
        Dim q3 As Double = (c3 * s1 * c2 + s3 * c1 * s2)
        Dim q4 As Double = (c3 * c1 * s2 - s3 * s1 * c2)
        Dim q5 As Double = (c3 * q1 + s3 * q2)

        Dim rotation1 As New Matrix4X4

        ' Example for angles (0, PI, 0): s1 = 1, c1 = 0, s2 = s3 = 0, so q3 = 1 and the rest are
        ' 0. Indices 0, 5 and 10 become -1, 1 and -1, which flips X and Z and keeps Y. For (0,
        ' PI/2, 0), indices 0..2 become (0, 0, -1) and 8..10 become (1, 0, 0).
        rotation1.SetIndexValue(0, q5 * q5 + q0 * q0 - q3 * q3 - q4 * q4)
        rotation1.SetIndexValue(1, 2 * q0 * q3 + 2 * q5 * q4)
        rotation1.SetIndexValue(2, 2 * q0 * q4 - 2 * q5 * q3)
        rotation1.SetIndexValue(3, 0)
        rotation1.SetIndexValue(4, 2 * q0 * q3 - 2 * q5 * q4)
        rotation1.SetIndexValue(5, q5 * q5 - q0 * q0 + q3 * q3 - q4 * q4)
        rotation1.SetIndexValue(6, 2 * q3 * q4 + 2 * q5 * q0)
        rotation1.SetIndexValue(7, 0)
        rotation1.SetIndexValue(8, 2 * q0 * q4 + 2 * q5 * q3)
        rotation1.SetIndexValue(9, 2 * q3 * q4 - 2 * q5 * q0)
        rotation1.SetIndexValue(10, q5 * q5 - q0 * q0 - q3 * q3 + q4 * q4)
        rotation1.SetIndexValue(11, 0)
        ' The translation fills indices 12-14 and index 15 is 1; the rotation's own row and column
        ' ends at 3, 7 and 11 stay 0.
        rotation1.SetIndexValue(12, translation.X)
        rotation1.SetIndexValue(13, translation.Y)
        rotation1.SetIndexValue(14, translation.Z)
        rotation1.SetIndexValue(15, 1)

        ' No return type is declared, so the matrix comes back as Object; callers assign it to
        ' Matrix4X4 variables, and EvaluateCablePort1 casts it with CType.
        Return rotation1
    End Function

    ''' <summary>
    ''' Constructs the outputs.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' ========================================
        Try

            'Initialize helper
            Dim smbHelper As New SymbolGeometryHelper
            ' These locals are reused by every piece, and each piece overwrites translation,
            ' orientation, pos and transform102 before use.
            Dim geometry As Geometry3d
            Dim translation As Vector
            Dim orientation As Vector
            Dim pos As Collection(Of Position)

            ' transform103 and transform104 are base transforms composed with transform102;
            ' transform100 is used only by the body.
            Dim transform100 As New Matrix4X4
            Dim transform102 As New Matrix4X4
            Dim transform103 As New Matrix4X4
            Dim transform104 As New Matrix4X4

            'Enclosure body (Z length, width, depth)
            'Body
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                ' DimDep - (DimDep - DimInDep) equals DimInDep. With the default values the offset
                ' is 0.0777875 - 0.0682625 = 0.009525, and the PI turn extrudes toward -X. The
                ' body therefore spans about x = -0.0095 to -0.0778, ending at -DimDep where the
                ' cover pieces begin.
                translation = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                orientation = New Vector(0, PI, 0)
                transform100 = GetTransformationMatrix(translation, orientation)
                ' Each piece hands the helper a new Matrix4X4, and the piece is then placed only
                ' by its own Transform call.
                smbHelper.SetActiveMatrix(New Matrix4X4)

                ' Create Linestring, project, and insert into SimplePhysical aspect.
                pos = New Collection(Of Position)
                ' Rectangle in the YZ plane at x = 0, closed by repeating the first point (five
                ' points, four edges), then extruded along +X before the transform moves it.
                pos.Add(New Position(0, (-DimWid.Value) / 2, (-DimLen.Value) / 2, False))
                pos.Add(New Position(0, (DimWid.Value) / 2, (-DimLen.Value) / 2, False))
                pos.Add(New Position(0, (DimWid.Value) / 2, (DimLen.Value) / 2, False))
                pos.Add(New Position(0, (-DimWid.Value) / 2, (DimLen.Value) / 2, False))
                pos.Add(New Position(0, (-DimWid.Value) / 2, (-DimLen.Value) / 2, False))
                geometry = New Projection3d(New LineString3d(pos), New Vector(1, 0, 0), (DimDep.Value - (DimDep.Value - DimInDep.Value)), True)
                geometry.Transform(transform100)
                ' Each output name is assigned once, so a skipped guard simply leaves that piece
                ' out.
                SimplePhysical.Outputs("BodyBox1") = geometry
            End If

            'Hub
            If DimLen.Value + DimHubH.Value > 0 Then
                ' The hub base sits at the top edge of the body (z = DimLen/2) and is offset
                ' -DimHubDist in X, turned PI/2 about Y.
                translation = New Vector((-DimHubDist.Value), 0, (DimLen.Value) / 2)
                orientation = New Vector(0, PI / 2, 0)
                transform102 = GetTransformationMatrix(translation, orientation)

                smbHelper.SetActiveMatrix(New Matrix4X4)
                ' Defaults give radius 0.0127 * 1.25 / 2 = 0.0079375 and length 0.12938125 +
                ' 0.0206375 = 0.15001875.
                geometry = smbHelper.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2, DimLen.Value + DimHubH.Value)
                geometry.Transform(transform102)
                SimplePhysical.Outputs("HubCylinder1") = geometry
            End If

            'Enclosure mounting
            'Bolts
            translation = New Vector(0, 0, 0)
            ' With zero translation and zero angles this is the identity matrix, so multiplying by
            ' transform103 below leaves each transform102 unchanged.
            orientation = New Vector(0, 0, 0)
            transform103 = GetTransformationMatrix(translation, orientation)
            'Left bottom
            If DimMThk.Value > 0 Then
                ' Bolt1 at (0, +DimBoltH, +DimBoltV/2), flipped by PI about Y like the body so it
                ' grows toward -X.
                translation = New Vector(0, (DimBoltH.Value), (DimBoltV.Value) / 2)  'Distance X and center bolt y,z
                orientation = New Vector(0, PI, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform103 * transform102
                smbHelper.SetActiveMatrix(New Matrix4X4)
                geometry = smbHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value) / 2, DimMThk.Value)
                geometry.Transform(transform102)
                SimplePhysical.Outputs("Bolt1") = geometry
            End If
            'left top
            If DimMThk.Value > 0 Then
                ' Bolt2 mirrors Bolt1 through the origin in Y and Z; both bolts share the DimMThk
                ' guard because it is their length.
                translation = New Vector(0, -(DimBoltH.Value), (-DimBoltV.Value) / 2)  'Distance X and center bolt y,z
                orientation = New Vector(0, PI, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform103 * transform102
                smbHelper.SetActiveMatrix(New Matrix4X4)
                geometry = smbHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value) / 2, DimMThk.Value)
                geometry.Transform(transform102)
                SimplePhysical.Outputs("Bolt2") = geometry
            End If

            'Mount Box 1
            If DimHubH.Value * 1.25 > 0 Then
                ' The Y centre is 3·DimSW/8, and the profile is DimSW/4 wide, so the box spans
                ' DimSW/8 to DimSW/2. With DimSW = 0.0889 that is y ≈ 0.0111 to 0.0445, and z =
                ' DimLen/2 + DimHubH.
                translation = New Vector((-DimMThk.Value) / 2, (-DimSW.Value) / 8 + DimSW.Value * 0.5, (DimLen.Value) / 2 + DimHubH.Value)
                orientation = New Vector(0, PI / 2, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform103 * transform102
                smbHelper.SetActiveMatrix(New Matrix4X4)

                ' Create Linestring, project, and insert into SimplePhysical aspect.
                pos = New Collection(Of Position)
                pos.Add(New Position(0, (-(DimSW.Value / 4)) / 2, (-DimMThk.Value) / 2, False))
                pos.Add(New Position(0, ((DimSW.Value) / 4) / 2, (-DimMThk.Value) / 2, False))
                pos.Add(New Position(0, ((DimSW.Value) / 4) / 2, (DimMThk.Value) / 2, False))
                pos.Add(New Position(0, (-(DimSW.Value / 4)) / 2, (DimMThk.Value) / 2, False))
                pos.Add(New Position(0, (-(DimSW.Value / 4)) / 2, (-DimMThk.Value) / 2, False))
                ' Extruded 1.25 × DimHubH; the guard DimHubH * 1.25 > 0 is the same as DimHubH >
                ' 0.
                geometry = New Projection3d(New LineString3d(pos), New Vector(1, 0, 0), (DimHubH.Value * 1.25), True)
                geometry.Transform(transform102)
                SimplePhysical.Outputs("MountBox1") = geometry
            End If

            'Mount Box 2
            If DimHubH.Value * 1.25 > 0 Then
                ' This box sits at the opposite Z end (-DimLen/2 - DimHubH). With the default
                ' values its Y centre is -0.022225 + 0.00396875 ≈ -0.01826.
                translation = New Vector((-DimMThk.Value) / 2, (-DimSW.Value) / 4 + (DimHubD.Value * 1.25) / 4, (-DimLen.Value) / 2 - DimHubH.Value) 'Distance X, width/4 + hub diameter projection / 4
                ' -PI/2 instead of PI/2 turns the extrusion the opposite way from Mount Box 1,
                ' matching its mirrored Z position.
                orientation = New Vector(0, -PI / 2, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform103 * transform102
                smbHelper.SetActiveMatrix(New Matrix4X4)

                ' Create Linestring, project, and insert into SimplePhysical aspect.
                pos = New Collection(Of Position)
                ' Full width is DimSW/2 + 1.25·DimHubD/2, halved on each side: with defaults
                ' 0.04445 + 0.0079375 = 0.0523875 wide.
                pos.Add(New Position(0, (-(DimSW.Value / 2 + (DimHubD.Value * 1.25) / 2) / 2), (-DimMThk.Value) / 2, False))
                pos.Add(New Position(0, ((DimSW.Value / 2 + (DimHubD.Value * 1.25) / 2) / 2), (-DimMThk.Value) / 2, False))
                pos.Add(New Position(0, ((DimSW.Value / 2 + (DimHubD.Value * 1.25) / 2) / 2), (DimMThk.Value) / 2, False))
                pos.Add(New Position(0, (-(DimSW.Value / 2 + (DimHubD.Value * 1.25) / 2) / 2), (DimMThk.Value) / 2, False))
                pos.Add(New Position(0, (-(DimSW.Value / 2 + (DimHubD.Value * 1.25) / 2) / 2), (-DimMThk.Value) / 2, False))
                geometry = New Projection3d(New LineString3d(pos), New Vector(1, 0, 0), (DimHubH.Value * 1.25), True)
                geometry.Transform(transform102)
                SimplePhysical.Outputs("MountBox2") = geometry
            End If

            'left width/2 for the surface cover
            translation = New Vector(0, (-DimSW.Value) / 2 + DimWid.Value / 2, 0)  'Distance Y is 180 degrees other side of enclosure from surface cover
            ' Shift for the left cover set: Y = DimWid/2 - DimSW/2, with defaults 0.09128125 -
            ' 0.04445 ≈ 0.04683. Because the cover rotations keep Y and this shift is along Y, the
            ' order of the later multiplication does not change the result.
            orientation = New Vector(0, 0, 0)
            transform104 = GetTransformationMatrix(translation, orientation) 'Move to rotate about center dimWid/2

            'left addition to surface cover to round off 
            If DimSThk.Value * 0.25 > 0 Then
                ' The first cover slab starts at x = -DimDep and the PI flip extrudes it further
                ' along -X by DimSThk/4.
                translation = New Vector(-DimDep.Value, 0, 0)
                orientation = New Vector(0, PI, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform104 * transform102

                smbHelper.SetActiveMatrix(New Matrix4X4)
                ' Create Linestring, project, and insert into SimplePhysical aspect.
                pos = New Collection(Of Position)
                pos.Add(New Position(0, -DimSW.Value / 2, (-DimLen.Value) / 2, False))
                pos.Add(New Position(0, (DimSW.Value) / 2, (-DimLen.Value) / 2, False))
                pos.Add(New Position(0, DimSW.Value / 2, (DimLen.Value) / 2, False))
                pos.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                pos.Add(New Position(0, -DimSW.Value / 2, (-DimLen.Value) / 2, False))
                ' Full DimSW × DimLen profile; with DimSThk = 0.06985 each slab is 0.0174625
                ' thick.
                geometry = New Projection3d(New LineString3d(pos), New Vector(1, 0, 0), (DimSThk.Value * 0.25), True)
                geometry.Transform(transform102)
                SimplePhysical.Outputs("SurfaceCoverBox1") = geometry
            End If

            'Left surface cover corners (two corners going up, and two going down. Tack onto side of dimSW.  Need two corners for enclosures without circle surface)
            'top surface cover boxes
            If DimSThk.Value * 0.25 > 0 Then
                ' Stacked directly beyond the first slab, starting at -DimDep - DimSThk/4, and it
                ' reaches -DimDep - DimSThk/2.
                translation = New Vector((-DimDep.Value) - DimSThk.Value * 0.25, 0, 0)
                orientation = New Vector(0, PI, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform104 * transform102

                smbHelper.SetActiveMatrix(New Matrix4X4)
                ' Create Linestring, project, and insert into SimplePhysical aspect.
                pos = New Collection(Of Position)
                ' Same rectangle scaled to 70% in both Y and Z and kept centred.
                pos.Add(New Position(0, (-(DimSW.Value * 0.7)) / 2, (-(DimLen.Value * 0.7)) / 2, False))
                pos.Add(New Position(0, ((DimSW.Value * 0.7) / 2), (-(DimLen.Value * 0.7)) / 2, False))
                pos.Add(New Position(0, ((DimSW.Value) * 0.7) / 2, (DimLen.Value * 0.7) / 2, False))
                pos.Add(New Position(0, (-(DimSW.Value * 0.7)) / 2, (DimLen.Value * 0.7) / 2, False))
                pos.Add(New Position(0, (-(DimSW.Value * 0.7)) / 2, (-(DimLen.Value * 0.7)) / 2, False))
                geometry = New Projection3d(New LineString3d(pos), New Vector(1, 0, 0), (DimSThk.Value * 0.25), True)
                geometry.Transform(transform102)
                SimplePhysical.Outputs("SurfaceCoverBox2") = geometry
            End If

            'Surface cover cylinder
            If DimSThk.Value * 0.5 > 0 Then
                ' Starts where the two slabs end (-DimDep - DimSThk/2) and adds another DimSThk/2
                ' beyond them.
                translation = New Vector((-DimDep.Value) - DimSThk.Value * 0.5, 0, 0)
                orientation = New Vector(0, PI, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform104 * transform102
                smbHelper.SetActiveMatrix(New Matrix4X4)
                ' Radius is DimLen·0.1; with defaults that is about 0.01294, and the length is
                ' 0.034925.
                geometry = smbHelper.CreateCylinder(OccurrenceConnection, (DimLen.Value * 0.2) / 2, ((DimSThk.Value) * 0.5))
                geometry.Transform(transform102)
                SimplePhysical.Outputs("SurfaceCylinder1") = geometry
            End If


            'right width for the surface cover to cover the hub to prevent leaks
            translation = New Vector(0, (DimSW.Value) / 2 - DimWid.Value / 2, 0)  'Distance Y is 180 degrees other side of enclosure from surface cover
            ' Negates the left shift, placing the right cover set symmetrically at Y = -(DimWid/2
            ' - DimSW/2).
            orientation = New Vector(0, 0, 0)
            transform104 = GetTransformationMatrix(translation, orientation)

            'RIGHT surface cover cylinder 
            If DimSThk.Value * 0.5 > 0 Then
                ' Identical to the left cylinder except for transform104 and the output name; the
                ' right set is built cylinder first, but the pieces are independent.
                translation = New Vector((-DimDep.Value) - DimSThk.Value * 0.5, 0, 0)
                orientation = New Vector(0, PI, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform104 * transform102
                smbHelper.SetActiveMatrix(New Matrix4X4)
                geometry = smbHelper.CreateCylinder(OccurrenceConnection, (DimLen.Value * 0.2) / 2, ((DimSThk.Value) * 0.5))
                geometry.Transform(transform102)
                SimplePhysical.Outputs("Surface2Cylinder1") = geometry
            End If

            'RIGHT addition to surface cover to round off
            If DimSThk.Value * 0.25 > 0 Then
                ' Right counterpart of SurfaceCoverBox1 at the same X range.
                translation = New Vector((-DimDep.Value), 0, 0)
                orientation = New Vector(0, PI, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform104 * transform102

                smbHelper.SetActiveMatrix(New Matrix4X4)
                ' Create Linestring, project, and insert into SimplePhysical aspect.
                pos = New Collection(Of Position)
                pos.Add(New Position(0, -DimSW.Value / 2, (-DimLen.Value) / 2, False))
                pos.Add(New Position(0, (DimSW.Value) / 2, (-DimLen.Value) / 2, False))
                pos.Add(New Position(0, DimSW.Value / 2, (DimLen.Value) / 2, False))
                pos.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                pos.Add(New Position(0, -DimSW.Value / 2, (-DimLen.Value) / 2, False))
                geometry = New Projection3d(New LineString3d(pos), New Vector(1, 0, 0), (DimSThk.Value * 0.25), True)
                geometry.Transform(transform102)
                SimplePhysical.Outputs("SurfaceCover2Box1") = geometry
            End If

            'RIGHT surface cover corners (two corners going up, and two going down. Tack onto side of dimSW.  Need two corners for enclosures without circle surface)
            'top surface cover boxes
            If DimSThk.Value * 0.25 > 0 Then
                ' Right counterpart of SurfaceCoverBox2, again at 70% size beyond the first slab.
                translation = New Vector((-DimDep.Value) - DimSThk.Value * 0.25, 0, 0)
                orientation = New Vector(0, PI, 0)
                transform102 = GetTransformationMatrix(translation, orientation)
                transform102 = transform104 * transform102

                smbHelper.SetActiveMatrix(New Matrix4X4)
                ' Create Linestring, project, and insert into SimplePhysical aspect.
                pos = New Collection(Of Position)
                pos.Add(New Position(0, (-(DimSW.Value * 0.7)) / 2, (-(DimLen.Value * 0.7)) / 2, False))
                pos.Add(New Position(0, ((DimSW.Value * 0.7) / 2), (-(DimLen.Value * 0.7)) / 2, False))
                pos.Add(New Position(0, ((DimSW.Value) * 0.7) / 2, (DimLen.Value * 0.7) / 2, False))
                pos.Add(New Position(0, (-(DimSW.Value * 0.7)) / 2, (DimLen.Value * 0.7) / 2, False))
                pos.Add(New Position(0, (-(DimSW.Value * 0.7)) / 2, (-(DimLen.Value * 0.7)) / 2, False))
                geometry = New Projection3d(New LineString3d(pos), New Vector(1, 0, 0), (DimSThk.Value * 0.25), True)
                geometry.Transform(transform102)
                SimplePhysical.Outputs("SurfaceCover2Box2") = geometry
            End If

        Catch ex As Exception
            'NECESSARY for Smart 3D to handle errors in the check process.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Evaluates the assembly.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' Any failure is rethrown unchanged by the Catch below, so the caller receives the
        ' original exception.
        Try
            ' Initialize the equipment object
            _equipment = CType(Occurrence, Equipment)

            ' Output 1 (DatumPoint1)
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' A new output is created only when none exists. An existing one is re-evaluated
                ' unless the user has taken control of its behaviour, and a user-deleted output is
                ' left alone entirely.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If

                ' The output can be deleted on its own only while the user controls it.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ' ******************************************************

            ' Output 2 CablePort1 (Cable (Direction))
            If CablePort1.HasBeenDeletedByUser = False Then
                ' Same create-or-refresh rule as the datum point; creation and evaluation both
                ' depend on _equipment assigned above.
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf IsBehaviorControlledByUser(CablePort1.Output) = False Then
                    EvaluateCablePort1(CablePort1.Output)
                End If

                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Passes the occurrence to this class's own ICustomWeightCG implementation.
            EvaluateWeightCG(Occurrence)

        Catch ex As System.Exception
            'NECESSARY for Smart 3D to handle errors in the check and compile processes.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Creates the cable nozzle rotated along with equipment
    ''' </summary>
    ''' <returns>BusinessObject representing nozzle</returns>
    Private Function CreateCablePort1() As BusinessObject
        ' Port index 1 on the equipment, identified by the equipment part's number.
        Dim _cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        ' Reads CablePort1.Output, which this method is only called to fill while it is still
        ' Nothing.
        _cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim businessObject As BusinessObject = _cablePort
        ' A new port is positioned at once by the same routine used later for refreshes.
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates the cable nozzles and calculate according to equipment measurements
    ''' </summary>
    ''' <param name="businessObject">The cable port to place</param>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' The conversion fails if the object passed in is not a CablePort.
        Dim _cablePort As CablePort = businessObject

        'place port on end face
        _cablePort.PortConstraint.PortPlacementType = PortPlacementType.Face

        ' Z is -(DimLen + 2·DimHubH)/2 = -DimLen/2 - DimHubH, the same Z as Mount Box 2. With
        ' defaults that is -0.0646906 - 0.0206375 ≈ -0.0853 at x = -0.01905.
        Dim translation As New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        Dim orientation As New Vector(0, PI / 2, 0)

        'Calculation of equipment transform
        Dim Matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, orientation), Matrix4X4)

        ' The combined equipment-times-local matrix gives the world position from its origin and
        ' the port direction from its X axis, so the port follows the equipment when it moves or
        ' rotates.
        _cablePort.Location = Matrix.Origin
        _cablePort.NormalVector = Matrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum point
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum is created at the local origin on the Structure aspect, oriented by the X
        ' axis.
        Dim origin As New Position(0, 0, 0)
        Dim businessObject As BusinessObject = _
        CreateDatumShape("DatumPoint1", AspectID.Structure, _
                         AxisDirection.XAxis, origin, False)
        ' Goes through the same evaluation used on refresh so creation and update place it
        ' identically.
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates the datum point
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        ' Pins the datum to the parent's origin, so it always coincides with the equipment's own
        ' origin.
        Dim datumShape As GenericShape = businessObject
        ' It is recommended to use the CreateDatumShape from 
        ' Ingr.SP3D.Equipment.Middle.EquipmentAssemblyDefinition
        ' to create a datum
        SetChildPositonRelativeToParent(datumShape, New Position(0, 0, 0))
    End Sub

    ''' <summary>
    ''' Returns Math.Atan of the argument in radians, within -PI/2 to PI/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Dim result As Double
        result = Math.Atan(d)
        Return result
    End Function

    ''' <summary>
    ''' Evaluates the weight and CG of the symbol
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

    ''' <summary>
    ''' Snapshot of a PipePortDef's values taken at construction; later changes to the source are
    ''' not tracked.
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
            ' Only termination class 5 keeps FlangeProjection and SeatingDepth from the
            ' definition; every other class sets both to 0.0. The raw fields
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are copied
            ' regardless.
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
            ' The nominal size and its unit string are split into two fields from the single NPD
            ' value.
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
