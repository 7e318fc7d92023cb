' Generates the physical shape and the two connection outputs of a parametric equipment enclosure
' from a catalog part and thirteen length inputs. ConstructOutputs builds an extruded enclosure
' box, a hub cylinder, two bolts, two mount blocks and two surface covers. Each shape is placed by
' a matrix from GetTransformationMatrix and stored under its own name in the physical aspect, and
' any part whose size is not positive is skipped. EvaluateAssembly first casts the occurrence to
' Equipment into _equipment, which the cable port methods read. It then creates the datum point
' and cable port when they are absent, or re-places them when the user does not control them. The
' cable port uses the same hub offset and quarter turn about Y as the hub cylinder, so it moves
' with the hub inputs.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Marked VariableOutputs; ConstructOutputs adds each named shape only when its size test is
''' positive, so the stored shapes vary with the inputs.
''' </summary>
<VariableOutputs(), CacheOption(CacheOptionType.Cached), SymbolVersion("1.0.0.0")>
Public Class EDS2B1BDeadEndTwoG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Occurrence cast to Equipment, set at the start of EvaluateAssembly. CreateCablePort1 and
    ''' EvaluateCablePort1 read its part, system and matrix, so they must run after that assignment.
    ''' </summary>
    Private _equipment As Equipment

#Region "Inputs"
    ''' <summary>
    ''' Input 1 is the catalog part; the dimension inputs follow as indices 2 to 14, each with the
    ''' default given as the attribute's last argument.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    'Cat numbers EDS2B1-B (dead end, two-line), EDS2B1H, EDS2B1K
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble
    ''' <summary>
    ''' DimBoltH is the Y offset of the two bolts, +DimBoltH for Bolt1 and -DimBoltH for Bolt2;
    ''' DimBoltDia above gives their radius as half its value.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble
    ''' <summary>
    ''' DimBoltV is the full Z spacing of the bolts: each sits at ±DimBoltV/2, which is ±0.0746125
    ''' with the default.
    ''' </summary>
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble
    ''' <summary>
    ''' DimDep is where both surface covers start on the -X side (x = -DimDep), and with DimInDep it
    ''' fixes the enclosure box start at -(DimDep - DimInDep).
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)>
    Public DimDep As InputDouble
    ''' <summary>
    ''' DimHubD scaled by 1.25 is the hub cylinder diameter; the same radius 1.25 * DimHubD / 2,
    ''' 0.0079375 by default, also sets the inner edge of MountBox2.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)>
    Public DimHubD As InputDouble
    ''' <summary>
    ''' DimHubDist is the -X offset shared by the hub cylinder and the cable port.
    ''' </summary>
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)>
    Public DimHubDist As InputDouble
    ''' <summary>
    ''' DimHubH lengthens the hub cylinder and sets the Z of both mount blocks and the cable port.
    ''' Times 1.25 it is the mount block extrusion, so mount blocks appear only when it is positive.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble
    ''' <summary>
    ''' DimInDep is the enclosure box extrusion length; the box is built only when it is positive,
    ''' since the guard DimDep - (DimDep - DimInDep) reduces to DimInDep.
    ''' </summary>
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)>
    Public DimInDep As InputDouble
    ''' <summary>
    ''' DimLen is the Z extent of the enclosure box and both surface covers; the cover cylinders use
    ''' 0.1 * DimLen as radius and sit at z = 0 or ±0.15 * DimLen.
    ''' </summary>
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)>
    Public DimLen As InputDouble
    ''' <summary>
    ''' DimMThk is the bolt length and the X thickness of the mount blocks; bolts are built only
    ''' when it is positive.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)>
    Public DimMThk As InputDouble
    ''' <summary>
    ''' DimSThk sets the surface cover depth: two stacked boxes each 0.25 * DimSThk thick, and
    ''' cylinders 0.5 * DimSThk long.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)>
    Public DimSThk As InputDouble
    ''' <summary>
    ''' DimSW is the Y width of each surface cover; the inner cover boxes use 0.7 of it and the
    ''' mount blocks take fractions of it.
    ''' </summary>
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble
    ''' <summary>
    ''' DimWid is the Y extent of the enclosure box. Each surface cover is shifted by ±(DimWid/2 -
    ''' DimSW/2), so its outer edge lines up with one side of the box.
    ''' </summary>
    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)>
    Public DimWid As InputDouble

#End Region

#Region "Outputs"

    ' Following are the names of the outputs
    '   DatumPoint1
    '   CablePort1


    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.IsOptional)>
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Holds the CablePort built by CreateCablePort1; EvaluateAssembly re-places it on each run
    ''' unless the user controls it.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.IsReadWrite)>
    Public CablePort1 As AssemblyOutput
#End Region

#Region "Aspect Definitions"
    ''' <summary>
    ''' All geometry from ConstructOutputs goes into this aspect's Outputs under thirteen distinct
    ''' string keys, each assigned at most once per run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
#End Region
    ''' <summary>
    ''' Builds a 4x4 rigid transform from Euler angles in radians. It forms a unit quaternion from
    ''' the half-angle sines and cosines, expands it into the nine rotation entries, and puts the
    ''' translation in entries 12 to 14. The result is returned as Object, so every caller casts it
    ''' back with CType. Zero angles give w = xx = yy = 0 and zz = 1, hence the identity rotation.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector) As Object
        Dim sinHalfY As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosHalfY As Double = Math.Cos(eulerAngles.Y / 2)

        Dim sinHalfZ As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosHalfZ As Double = Math.Cos(eulerAngles.Z / 2)

        Dim sinHalfX As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosHalfX As Double = Math.Cos(eulerAngles.X / 2)

        ' cysz and sysz are products shared by the four quaternion components below.
        Dim cysz As Double = cosHalfY * cosHalfZ
        Dim sysz As Double = sinHalfY * sinHalfZ
        ' zz is the scalar part of the quaternion; w, xx and yy are its vector part, each mixing
        ' the X, Y and Z half-angles.
        Dim w As Double = sinHalfX * cysz - cosHalfX * sysz
        Dim xx As Double = cosHalfX * sinHalfY * cosHalfZ + sinHalfX * cosHalfY * sinHalfZ
        Dim yy As Double = cosHalfX * cosHalfY * sinHalfZ - sinHalfX * sinHalfY * cosHalfZ
        Dim zz As Double = cosHalfX * cysz + sinHalfX * sysz

        Dim matrix As New Matrix4X4()

        ' Entries 0–2, 4–6 and 8–10 hold the rotation, and 3, 7 and 11 stay 0. Example: angles (0,
        ' π, 0) give sinHalfY = 1 and cosHalfY = 0, so xx = 1 and the others are 0; entries 0, 5
        ' and 10 become -1, 1 and -1, a half turn that flips X and Z and keeps Y. Angles (0, π/2,
        ' 0) give xx = zz ≈ 0.7071, so entries 0–2 become (0, 0, -1) and 8–10 become (1, 0, 0).
        matrix.SetIndexValue(0, (zz * zz + w * w - xx * xx - yy * yy))
        matrix.SetIndexValue(1, (2 * w * xx + 2 * zz * yy))
        matrix.SetIndexValue(2, (2 * w * yy - 2 * zz * xx))
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, (2 * w * xx - 2 * zz * yy))
        matrix.SetIndexValue(5, (zz * zz - w * w + xx * xx - yy * yy))
        matrix.SetIndexValue(6, (2 * xx * yy + 2 * zz * w))
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, (2 * w * yy + 2 * zz * xx))
        matrix.SetIndexValue(9, (2 * xx * yy - 2 * zz * w))
        matrix.SetIndexValue(10, (zz * zz - w * w - xx * xx + yy * yy))
        matrix.SetIndexValue(11, 0)
        ' Translation goes in entries 12 to 14 with entry 15 set to 1, so a transformed point is
        ' rotated first and then moved by the translation.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        Return matrix

    End Function

    ''' <summary>
    ''' Creates every physical shape. Each part follows the same steps: build a local rectangle or
    ''' cylinder at the origin, get its placement matrix, optionally combine it with a base matrix,
    ''' apply it with Transform, and store the shape under its name. A part whose size test is not
    ''' positive is not created at all.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim geometryHelper As SymbolGeometryHelper
        Dim translation As Vector
        Dim eulerAngles As Vector
        Dim ctrlPoint As ControlPoint
        Dim geometry As Geometry3d
        Dim boxTrace As BusinessObject
        Dim pointList As List(Of Position)
        Dim positions As Collection(Of Position)
        Dim enclosureBoxPositions As Collection(Of Position)
        Try

            geometryHelper = New SymbolGeometryHelper

            '========================
            ' BEGIN ConstructOutputs
            '========================

            Dim transformMat As Matrix4X4 = New Matrix4X4()
            ' cableMat, ScoverMat and ScoverMat2 are base matrices multiplied in front of a part's
            ' own transform: cableMat for the bolts and mount blocks, ScoverMat for the first
            ' surface cover, and ScoverMat2 for the second.
            Dim cableMat As Matrix4X4 = New Matrix4X4()
            Dim ScoverMat As Matrix4X4 = New Matrix4X4()
            Dim ScoverMat2 As Matrix4X4 = New Matrix4X4()

            'Enclosure box

            If (DimDep.Value - (DimDep.Value - DimInDep.Value) > 0) Then

                ' The box is a DimWid by DimLen rectangle in the YZ plane, extruded DimInDep along
                ' +X, then half-turned about Y so it extends toward -X. With defaults it starts at
                ' x = -(0.0777875 - 0.0682625) = -0.009525, and its far face lies at -0.009525 -
                ' 0.0682625 = -0.0777875, which is -DimDep.
                translation = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

                ' The helper's active matrix is reset to a new Matrix4X4 before each part, so the
                ' placement comes from the later Transform call only.
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Five points, with the first repeated at the end, close the rectangle for the
                ' extrusion; every box below uses the same pattern.
                positions = New Collection(Of Position)()
                positions.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                ' Projection3d extrudes the closed outline along +X by the given length, here
                ' DimInDep once the guard expression is simplified.
                geometry = New Projection3d(New LineString3d(positions), New Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)

                geometry.Transform(transformMat)

                Me.SimplePhysical.Outputs("BodyBox1") = geometry

            End If

            'Connector housing cylinder
            If (DimLen.Value + DimHubH.Value > 0) Then

                ' The hub is placed at x = -DimHubDist, z = DimLen/2 with a quarter turn about Y.
                ' Defaults give radius 1.25 * 0.0127 / 2 = 0.0079375 and length 0.12938125 +
                ' 0.0206375 = 0.15001875; the guard only checks that this length is positive.
                translation = New Vector(-DimHubDist.Value, 0, DimLen.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                geometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + DimHubH.Value)
                geometry.Transform(transformMat)

                Me.SimplePhysical.Outputs("HubCylinder1") = geometry

            End If

            '---------Cable and Attachment----------
            translation = New Vector(0, 0, 0)               'm
            ' Zero translation and angles make cableMat the identity, as traced in
            ' GetTransformationMatrix, so cableMat * transformMat below leaves each part's
            ' placement unchanged.
            eulerAngles = New Vector(0, 0, 0)
            cableMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            'Bolts
            If (DimMThk.Value > 0) Then

                ' Bolt1 sits at (0, DimBoltH, DimBoltV/2) and Bolt2 below at the opposite corner
                ' (0, -DimBoltH, -DimBoltV/2), both half-turned about Y. The defaults put them at
                ' y = ±0.0333375, z = ±0.0746125.
                translation = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = cableMat * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())
                ' Each bolt is a cylinder of radius DimBoltDia/2 and length DimMThk, so the
                ' DimMThk > 0 guard keeps out zero-length bolts.
                geometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                geometry.Transform(transformMat)

                Me.SimplePhysical.Outputs("Bolt1") = geometry

            End If

            ' Same guard as Bolt1, so the two bolts are always created or skipped together.
            If (DimMThk.Value > 0) Then

                translation = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = cableMat * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())
                geometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                geometry.Transform(transformMat)

                Me.SimplePhysical.Outputs("Bolt2") = geometry
            End If


            'MountBox1
            'Mount-enclosure Top
            If (DimHubH.Value * 1.25 > 0) Then

                ' MountBox1 is a DimSW/4 by DimMThk rectangle centred at y = 3*DimSW/8, so it
                ' spans y from DimSW/4 to DimSW/2 (0.022225 to 0.04445 by default). It sits at z =
                ' DimLen/2 + DimHubH, offset -DimMThk/2 in X, and is given a quarter turn about Y.
                translation = New Vector(-DimMThk.Value / 2, -DimSW.Value / 8 + DimSW.Value * 0.5, DimLen.Value / 2 + DimHubH.Value)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = cableMat * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New Collection(Of Position)()

                positions.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))
                positions.Add(New Position(0, DimSW.Value / 4 / 2, -DimMThk.Value / 2, False))
                positions.Add(New Position(0, DimSW.Value / 4 / 2, DimMThk.Value / 2, False))
                positions.Add(New Position(0, -(DimSW.Value / 4) / 2, DimMThk.Value / 2, False))
                positions.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))

                ' Extrusion length is 1.25 * DimHubH, 0.025796875 by default, which is the
                ' quantity the guard above tests.
                geometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                geometry.Transform(transformMat)

                Me.SimplePhysical.Outputs("MountBox1") = geometry

            End If

            'MountBox2
            'Mount-enclosure Bottom
            If (DimHubH.Value * 1.25 > 0) Then

                ' MountBox2 uses the opposite quarter turn and z = -DimLen/2 - DimHubH. With R =
                ' 1.25 * DimHubD / 2, its half-width is DimSW/4 + R/2 and its centre is y =
                ' -DimSW/4 + R/2, so it spans y from -DimSW/2 to R. Defaults give centre
                ' -0.01825625 and half-width 0.02619375, hence -0.04445 to 0.0079375, ending at
                ' the hub cylinder's radius.
                translation = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + DimHubD.Value * 1.25 / 4, -DimLen.Value / 2 - DimHubH.Value)
                eulerAngles = New Vector(0, -Math.PI / 2, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = cableMat * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New Collection(Of Position)()

                positions.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                positions.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                positions.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                positions.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                positions.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))

                geometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                geometry.Transform(transformMat)

                Me.SimplePhysical.Outputs("MountBox2") = geometry

            End If

            'Surface Cover
            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ' ScoverMat is a pure shift along Y by DimWid/2 - DimSW/2, 0.04683125 by default. The
            ' first cover therefore spans y from 0.00238125 to 0.09128125, and its outer edge
            ' meets the box side at DimWid/2.
            ScoverMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)


            ' The first cover stacks two layers outward from x = -DimDep. SurfaceCoverBox1 (DimSW
            ' by DimLen) runs to -DimDep - 0.25*DimSThk, which is -0.09525 by default.
            ' SurfaceCoverBox2, at 0.7 of that size, fills the next 0.25*DimSThk. Each is extruded
            ' along +X and half-turned to face -X.
            If (DimSThk.Value * 0.25 > 0) Then

                translation = New Vector(-DimDep.Value, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                ' The half turn about Y leaves Y unchanged, so multiplying by the pure Y shift in
                ' ScoverMat gives the same placement in either product order.
                transformMat = ScoverMat * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New Collection(Of Position)()

                positions.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))

                geometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                geometry.Transform(transformMat)
                Me.SimplePhysical.Outputs("SurfaceCoverBox1") = geometry
            End If

            If (DimSThk.Value * 0.25 > 0) Then

                ' Starts where SurfaceCoverBox1 ends, at x = -DimDep - 0.25*DimSThk.
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = ScoverMat * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New Collection(Of Position)()

                ' The 0.7 scale on both sides gives 0.06223 by 0.090566875 with defaults, centred
                ' on the same point as the larger box.
                positions.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                positions.Add(New Position(0, DimSW.Value * 0.7 / 2, -(DimLen.Value * 0.7) / 2, False))
                positions.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
                positions.Add(New Position(0, -(DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2, False))
                positions.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))

                geometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                geometry.Transform(transformMat)
                Me.SimplePhysical.Outputs("SurfaceCoverBox2") = geometry
            End If

            If (DimSThk.Value * 0.5 > 0) Then

                ' This cylinder is placed at x = -DimDep - 0.5*DimSThk, with radius 0.1*DimLen and
                ' length 0.5*DimSThk (0.012938125 and 0.034925 by default).
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = ScoverMat * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                geometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)
                geometry.Transform(transformMat)

                Me.SimplePhysical.Outputs("SurfaceCylinder1") = geometry

            End If


            'BEGIN surface cover 2
            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ' ScoverMat2 mirrors ScoverMat with the opposite Y shift, putting the second cover
            ' from -DimWid/2 to -DimWid/2 + DimSW (-0.09128125 to -0.00238125 by default). With
            ' defaults, the two covers leave a 0.0047625 gap about y = 0.
            ScoverMat2 = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            ' Unlike the first cover, this one gets two cylinders, at z = +0.15*DimLen here and
            ' -0.15*DimLen below (±0.0194071875 by default), each the same size as
            ' SurfaceCylinder1.
            If (DimSThk.Value * 0.5 > 0) Then

                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, DimLen.Value * 0.15)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = ScoverMat2 * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                geometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)
                geometry.Transform(transformMat)

                Me.SimplePhysical.Outputs("Surface2Cylinder1") = geometry

            End If



            If (DimSThk.Value * 0.5 > 0) Then

                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, -DimLen.Value * 0.15)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = ScoverMat2 * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                geometry = geometryHelper.CreateCylinder(OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)
                geometry.Transform(transformMat)

                Me.SimplePhysical.Outputs("Surface2Cylinder2") = geometry

            End If


            'surface cover box  2--------------------------------------------
            If (DimSThk.Value * 0.25 > 0) Then

                ' These two boxes repeat SurfaceCoverBox1 and SurfaceCoverBox2 with ScoverMat2 in
                ' place of ScoverMat, so the layers match those of the first cover.
                translation = New Vector(-DimDep.Value, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = ScoverMat2 * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New Collection(Of Position)()

                positions.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                positions.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                positions.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))

                geometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                geometry.Transform(transformMat)
                Me.SimplePhysical.Outputs("SurfaceCover2Box1") = geometry
            End If

            'surface cover box 2 again---------------------------------------
            If (DimSThk.Value * 0.25 > 0) Then

                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                transformMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformMat = ScoverMat2 * transformMat

                geometryHelper.SetActiveMatrix(New Matrix4X4())

                positions = New Collection(Of Position)()

                positions.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                positions.Add(New Position(0, DimSW.Value * 0.7 / 2, -(DimLen.Value * 0.7) / 2, False))
                positions.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
                positions.Add(New Position(0, -(DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2, False))
                positions.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))

                geometry = New Projection3d(New LineString3d(positions), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                geometry.Transform(transformMat)
                Me.SimplePhysical.Outputs("SurfaceCover2Box2") = geometry
            End If

            'END surface cover 2 ---------------------------------------

            translation = New Vector(0, 0, 0)               'm
            eulerAngles = New Vector(0, 0, 0)
            cableMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat2 = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, 0)               'm
            eulerAngles = New Vector(0, 0, 0)
            cableMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat2 = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, 0)               'm
            eulerAngles = New Vector(0, 0, 0)
            cableMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat2 = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, 0)               'm
            eulerAngles = New Vector(0, 0, 0)
            cableMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat2 = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, 0)               'm
            eulerAngles = New Vector(0, 0, 0)
            cableMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat2 = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0, 0, 0)               'm
            eulerAngles = New Vector(0, 0, 0)
            cableMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            eulerAngles = New Vector(0, 0, 0)
            ScoverMat2 = CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            '========================
            ' END ConstructOutputs
            '========================
        Catch ex As Exception
            ' The handler only rethrows with Throw, which keeps the original exception and its
            ' stack trace for the caller.
            Throw
        End Try
    End Sub

#Region "Evaluate methods for switching between outputs"

    ''' <summary>
    ''' _equipment is set first because the cable port methods read it. The datum point and cable
    ''' port follow one pattern: skip an output the user deleted, create it when it has no output,
    ''' otherwise re-place it only when the user does not control it. Independent deletion is
    ''' allowed exactly when the user controls the output.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Get the Equipment
            _equipment = DirectCast(Occurrence, Equipment)

            ' Datum point  1
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then

                ' Creation already runs EvaluateDatumPoint1, so a newly created output is not
                ' evaluated a second time in this pass.
                If Me.DatumPoint1.Output Is Nothing Then
                    ' Check if the behavior is not already constructed by user. This may happen if custom assembly 
                    ' has been changed and therefore not updateable and the output may have been constructed separately
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                    Me.EvaluateDatumPoint1(Me.DatumPoint1.Output)
                End If
                ' Can delete independantly when it is constructed by user.
                Me.DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If


            ' Cable port 1
            If Not Me.CablePort1.HasBeenDeletedByUser Then

                ' A new port is placed inside CreateCablePort1; an existing one is re-placed from
                ' the current inputs by EvaluateCablePort1.
                If Me.CablePort1.Output Is Nothing Then
                    ' Check if the behavior is not already constructed by user. This may happen if custom assembly 
                    ' has been changed and therefore not updateable and the output may have been constructed separately
                    Me.CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                    Me.EvaluateCablePort1(Me.CablePort1.Output)
                End If
                ' Can delete independantly when it is constructed by user.
                Me.CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If
            ' Runs the ICustomWeightCG member after both outputs are handled, passing the same
            ' occurrence.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Makes the port from the equipment's part number, port index 1 and the equipment as its
    ''' system, then runs EvaluateCablePort1 so the new port is placed before it is returned.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim objCablePort As New CablePort(_equipment.Part.PartNumber, 1, DirectCast(_equipment, ISystem), False)
        objCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim output As BusinessObject = objCablePort
        ' Populate outputs with some default values.
        EvaluateCablePort1(output)
        Return output
    End Function

    ''' <summary>
    ''' Places the port in global coordinates from the current inputs; it relies on _equipment
    ''' having been set by EvaluateAssembly.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim objCablePort = DirectCast(businessObject, CablePort)
        'Basic Port Information

        objCablePort.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry

        'Port location and direction.

        Dim translation As New Vector(-DimHubDist.Value, 0, (-DimLen.Value - (2 * DimHubH.Value)) / 2)

        ' The port uses the hub cylinder's X offset and quarter turn. Its Z, (-DimLen -
        ' 2*DimHubH)/2 = -0.085328125 by default, equals the hub placement z = DimLen/2 minus the
        ' hub length DimLen + DimHubH.
        Dim eulerAngles As New Vector(0, Math.PI / 2, 0)
        ' The local placement is pre-multiplied by the equipment's matrix, so the port's location
        ' and direction include the equipment's own position and rotation.
        Dim portMatrix As Matrix4X4 = Me._equipment.Matrix * CType(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        objCablePort.Location = portMatrix.Origin
        ' The normal is the X axis of the combined matrix, so it turns with both the quarter turn
        ' about Y and the equipment's rotation.
        objCablePort.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum as a generic shape named DatumPoint1 in the structural aspect with no axis
    ''' direction, then places it through EvaluateDatumPoint1.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim relativeDirectionPosition As New Position(0.0, 0.0, 0.0)
        Dim datumShape As GenericShape = Me.CreateDatumShape("DatumPoint1", AspectID.Structural, AxisDirection.None, relativeDirectionPosition, False)

        Dim output As BusinessObject = datumShape
        ' Populate outputs with some default values.
        Me.EvaluateDatumPoint1(output)

        Return output
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumShape As GenericShape = DirectCast(businessObject, GenericShape)

        Dim offset As New Position(0.0, 0.0, 0.0)
        ' A zero offset keeps the datum at its parent's origin each time it is evaluated.
        Me.SetChildPositonRelativeToParent(datumShape, offset)
    End Sub

#End Region
#Region "Arctangent function"
    ''' <summary>
    ''' Returns Math.Atan of d, an angle in radians between -π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function
#End Region


#Region " ICustomWeightCG Members "
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

    ''' <summary>
    ''' Holds a flat copy of a PipePortDef's values; the constructor copies each one, with the two
    ''' conditional fields noted there.
    ''' </summary>
    Private Class PipingPort

        'Used for Piping Ports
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
        ''' Copies the definition field by field, splitting NPD into its size and units and
        ''' converting the flow direction with CInt.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)

            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are filled only for termination class 5 and are
            ' 0.0 otherwise, while FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth
            ' are copied for every class.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0.0
                Me.SeatingDepth = 0.0
            End If

            Me.FlowDirection = CInt(pipePortDef.FlowDirection)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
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

        End Sub

    End Class
End Class
