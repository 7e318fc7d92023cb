' Builds the parametric 3D model of an equipment item. The model has a rectangular enclosure body,
' a hub cylinder, two bolts, two mount blocks and two surface-cover groups, plus a datum point and
' two cable ports. ConstructOutputs turns the thirteen numeric inputs into solids in the symbol's
' own frame and files them under named outputs of the physical aspect, skipping any part whose
' controlling size is not positive. EvaluateAssembly first stores the occurrence as Equipment,
' then creates or re-evaluates the datum and ports, placing the ports by combining the equipment's
' matrix with local transforms from GetTransformationMatrix. Option Strict Off lets that
' function's Object result and the BusinessObject parameters be assigned to typed variables
' without explicit casts.
Option Strict Off

Imports System
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Common.Middle.Services

''' <summary>
''' The solids come from ConstructOutputs, while the datum point and cable ports come from
''' EvaluateAssembly; the attributes below register the three assembly outputs and the one physical
''' aspect that these two methods fill.
''' </summary>
<CacheOption(CType(4, CacheOptionType)),
 VariableOutputs(),
 SymbolVersion("1.0.0.0")>
Public Class EDS2B1BThruFeedTwoG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Class Variables"
    ''' <summary>
    ''' Set from Occurrence at the start of EvaluateAssembly and read by the port creation and
    ''' evaluation methods for the part number and the equipment matrix, so those methods depend on
    ''' EvaluateAssembly having assigned it first.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Inputs"

    ''' <summary>
    ''' Input index 1 is the catalog part; the numeric inputs follow at consecutive indices 2
    ''' through 14.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Each InputDouble attribute gives the input's index, name, description and default value; the
    ''' worked examples below use these defaults, so each bolt here gets a radius of 0.00873125 / 2
    ''' = 0.004365625.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble

    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble

    ''' <summary>
    ''' Bolts sit at plus and minus half of this value along Z, so with the default 0.149225 they
    ''' are 0.149225 apart in Z.
    ''' </summary>
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble

    ''' <summary>
    ''' Together with DimInDep this places the body box, which ends at X = -DimDep with its near
    ''' face at -(DimDep - DimInDep), or -0.009525 with the defaults; the surface covers start at X
    ''' = -DimDep.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)>
    Public DimDep As InputDouble

    ''' <summary>
    ''' Scaled by 1.25 wherever it is used; the hub cylinder radius is DimHubD * 1.25 / 2, which
    ''' gives 0.0079375 by default.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)>
    Public DimHubD As InputDouble

    ''' <summary>
    ''' Negated to give the X offset of the hub cylinder and of both cable ports.
    ''' </summary>
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)>
    Public DimHubDist As InputDouble

    ''' <summary>
    ''' Lengthens the hub cylinder by this amount at each end and sets the Z offset of the cable
    ''' ports; times 1.25, it is the projection depth of each mount box.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble

    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)>
    Public DimInDep As InputDouble

    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)>
    Public DimLen As InputDouble

    ''' <summary>
    ''' Used as the bolt length, as the Z extent of each mount box profile and, halved and negated,
    ''' as the mount boxes' X offset; the bolts are built only when it is positive.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)>
    Public DimMThk As InputDouble

    ''' <summary>
    ''' Used in quarters and halves: each cover plate is DimSThk * 0.25 thick and each cover
    ''' cylinder is DimSThk * 0.5 long.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)>
    Public DimSThk As InputDouble

    ''' <summary>
    ''' Cover plates are DimSW wide, and the shift (DimWid - DimSW) / 2 moves each cover group so
    ''' one long edge lines up with a side of the enclosure. With the defaults the shift is
    ''' (0.1825625 - 0.0889) / 2 = 0.04683125, which puts the outer edge at 0.04683125 + 0.04445 =
    ''' 0.09128125 = DimWid / 2.
    ''' </summary>
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble

    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)>
    Public DimWid As InputDouble

#End Region

#Region "Outputs"
    ''' <summary>
    ''' The three assembly outputs are created on the first evaluation and refreshed afterwards in
    ''' EvaluateAssembly; each is left alone once the user has deleted it.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"),
     CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput
#End Region

#Region "Aspects"

    ''' <summary>
    ''' ConstructOutputs stores each solid in this aspect's Outputs collection by name, so a part
    ''' whose size guard fails has no entry under its name.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition


#End Region

#Region "Constructor"
    ' default constructor
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Converts Euler angles about X, Y and Z into a unit quaternion built from half-angle sines
    ''' and cosines, then expands it into the rotation part of a 4x4 matrix and puts the translation
    ''' in indices 12 to 14. The result is returned as Object and converted to Matrix4X4 by the
    ''' callers. Example: angles (0, PI, 0) give q0 = 0, q1 = 0, q2 = 1, q3 = 0, so indices 0, 5 and
    ''' 10 become -1, 1 and -1 and the rest of the rotation part is 0. That is a half turn about Y
    ''' that reverses X and Z.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' Compute the euler parameters (qw,qx,qy,qz) for the given euler angles (bank,pitch,yaw) (Roll, Pitch, Yaw).
        ' Bank refers to x-axis, pitch refers to y-axis and yaw refers to z-axis.
        Dim sinY As Double = Math.Sin((eulerAngles.Y) / 2)
        Dim cosY As Double = Math.Cos((eulerAngles.Y) / 2)
        Dim sinZ As Double = Math.Sin((eulerAngles.Z) / 2)
        Dim cosZ As Double = Math.Cos((eulerAngles.Z) / 2)
        Dim sinX As Double = Math.Sin((eulerAngles.X) / 2)
        Dim cosX As Double = Math.Cos((eulerAngles.X) / 2)

        Dim cosYcosZ As Double = (cosY * cosZ)
        Dim sinYsinZ As Double = (sinY * sinZ)
        ' q1, q2 and q3 form the vector part and q0 the scalar part of the quaternion; for angles
        ' (0, PI / 2, 0) they are 0, 0.7071, 0 and 0.7071.
        Dim q1 As Double = (sinX * cosYcosZ) - (cosX * sinYsinZ)
        Dim q2 As Double = (cosX * sinY * cosZ) + (sinX * cosY * sinZ)
        Dim q3 As Double = (cosX * cosY * sinZ) - (sinX * sinY * cosZ)
        Dim q0 As Double = (cosX * cosYcosZ) + (sinX * sinYsinZ)

        ' Indices 0 to 2, 4 to 6 and 8 to 10 hold the three rotated axes, indices 3, 7 and 11 stay
        ' 0, and index 15 is 1. For angles (0, PI / 2, 0), indices 0 to 2 become (0, 0, -1) and
        ' indices 8 to 10 become (1, 0, 0).
        Dim transformationMatrix As New Matrix4X4
        'set the primary axes
        transformationMatrix.SetIndexValue(0, q0 * q0 + q1 * q1 - q2 * q2 - q3 * q3)
        transformationMatrix.SetIndexValue(1, 2 * q1 * q2 + 2 * q0 * q3)
        transformationMatrix.SetIndexValue(2, 2 * q1 * q3 - 2 * q0 * q2)
        transformationMatrix.SetIndexValue(3, 0)
        transformationMatrix.SetIndexValue(4, 2 * q1 * q2 - 2 * q0 * q3)
        transformationMatrix.SetIndexValue(5, q0 * q0 - q1 * q1 + q2 * q2 - q3 * q3)
        transformationMatrix.SetIndexValue(6, 2 * q2 * q3 + 2 * q0 * q1)
        transformationMatrix.SetIndexValue(7, 0)
        transformationMatrix.SetIndexValue(8, 2 * q1 * q3 + 2 * q0 * q2)
        transformationMatrix.SetIndexValue(9, 2 * q2 * q3 - 2 * q0 * q1)
        transformationMatrix.SetIndexValue(10, q0 * q0 - q1 * q1 - q2 * q2 + q3 * q3)
        transformationMatrix.SetIndexValue(11, 0)
        ' The translation sits in the last group of four, so it is applied after the rotation, and
        ' a point at the local origin lands exactly on the translation vector.
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(15, 1)
        Return transformationMatrix
    End Function

#Region "Object Construction"
    ''' <summary>
    ''' Construct the output(s) for this symbol definition.  This method
    ''' represents the entry point for this custom implementation.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' Each part follows the same steps: check that its size is positive, build a local
        ' transform, reset the helper's active matrix, build the shape around the local origin,
        ' apply the transform and store the result by name. Profile-based shapes use a closed
        ' five-point rectangle in the X = 0 plane, with its first point repeated at the end,
        ' projected along +X. Any exception is rethrown unchanged by the bare Throw.
        Try
            ' Set the outputs
            Dim symbolGeomHelper As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper()

            ' Construct the Aspect's representations
            Dim rangePos As Collection(Of Position)
            Dim bodyBox1 As Projection3d
            Dim translation As Vector
            Dim rotation As Vector
            Dim transform As New Matrix4X4
            Dim xformMount As New Matrix4X4
            Dim xformSurface1 As New Matrix4X4
            Dim xformSurface2 As New Matrix4X4

            ' The size expression reduces to DimInDep, so the body box is built only when the
            ' inside depth is positive, and that same value, 0.0682625 by default, is its
            ' thickness.
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                ' The box is projected along +X from 0 to DimInDep, flipped by the half turn about
                ' Y to run from 0 down to -DimInDep, then shifted by -(DimDep - DimInDep). With
                ' the defaults it spans X from -0.009525 to -0.0777875, ending at -DimDep.
                translation = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                rangePos = New Collection(Of Position)
                ' The profile is DimWid wide in Y and DimLen long in Z, centred on the origin.
                rangePos.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                rangePos.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                rangePos.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                rangePos.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                rangePos.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))

                bodyBox1 = New Projection3d(New LineString3d(rangePos), New Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                bodyBox1.Transform(transform)
                SimplePhysical.Outputs("BodyBox1") = bodyBox1
            End If

            ' The hub cylinder has radius DimHubD * 1.25 / 2 and length DimLen + 2 * DimHubH,
            ' which are 0.0079375 and 0.17065625 with the defaults. Its translation and quarter
            ' turn about Y match CablePort1's local transform exactly.
            If DimLen.Value + 2 * DimHubH.Value > 0 Then
                translation = New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
                rotation = New Vector(0, Math.PI * 0.5, 0)
                transform = GetTransformationMatrix(translation, rotation)
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                Dim hubCylinder1 As Geometry3d = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + 2 * DimHubH.Value)
                hubCylinder1.Transform(transform)
                SimplePhysical.Outputs("HubCylinder1") = hubCylinder1
            End If

            ' xformMount has zero translation and zero rotation and is multiplied in front of each
            ' bolt and mount-box transform, so changing it here moves those four parts together.
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            xformMount = GetTransformationMatrix(translation, rotation)

            ' The bolts are placed on a diagonal: this one at (0, DimBoltH, DimBoltV / 2) and the
            ' next at the negated Y and Z, both given a half turn about Y and both DimMThk long.
            ' With the defaults they sit at Y = ±0.0333375 and Z = ±0.0746125.
            If DimMThk.Value > 0 Then
                translation = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformMount * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' Bolt1
                Dim bolt1 As Geometry3d = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                bolt1.Transform(transform)
                SimplePhysical.Outputs("Bolt1") = bolt1
            End If


            If DimMThk.Value > 0 Then
                translation = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformMount * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' Bolt2
                Dim bolt2 As Geometry3d = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                bolt2.Transform(transform)
                SimplePhysical.Outputs("Bolt2") = bolt2
            End If

            ' DimHubH * 1.25 > 0 holds exactly when DimHubH > 0. The profile half-width (DimSW / 2
            ' + DimHubD * 1.25 / 2) / 2 is (0.04445 + 0.0079375) / 2 = 0.02619375 by default. The
            ' block is DimMThk deep in the profile and projected DimHubH * 1.25 = 0.025796875.
            If DimHubH.Value * 1.25 > 0 Then
                ' With the defaults the block is centred at Y = DimSW / 4 - DimHubD * 1.25 / 4 =
                ' 0.01825625 and Z = DimLen / 2 + DimHubH = 0.085328125, with a quarter turn about
                ' +Y.
                translation = New Vector(-DimMThk.Value / 2, DimSW.Value / 4 - DimHubD.Value * 1.25 / 4, DimLen.Value / 2 + DimHubH.Value)
                rotation = New Vector(0, Math.PI * 0.5, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformMount * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                rangePos = New Collection(Of Position)
                rangePos.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                rangePos.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                rangePos.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                rangePos.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                rangePos.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))

                Dim mountBox1 As New Projection3d(New LineString3d(rangePos), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                mountBox1.Transform(transform)
                SimplePhysical.Outputs("MountBox1") = mountBox1
            End If

            If DimHubH.Value * 1.25 > 0 Then
                ' Mirror of MountBox1: the Y and Z offsets are negated and the quarter turn about
                ' Y has the opposite sign, so this block projects the opposite way in the X-Z
                ' plane.
                translation = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + DimHubD.Value * 1.25 / 4, -DimLen.Value / 2 - DimHubH.Value)
                rotation = New Vector(0, -Math.PI * 0.5, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformMount * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                rangePos = New Collection(Of Position)
                rangePos.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                rangePos.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                rangePos.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                rangePos.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                rangePos.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))

                Dim mountBox2 As New Projection3d(New LineString3d(rangePos), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                mountBox2.Transform(transform)
                SimplePhysical.Outputs("MountBox2") = mountBox2
            End If


            ' Shifts the first cover group by (DimWid - DimSW) / 2 in Y, 0.04683125 by default,
            ' and is combined in front of each transform in that group.
            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface1 = GetTransformationMatrix(translation, rotation)

            ' DimSThk * 0.25 > 0 holds exactly when DimSThk > 0, so all cover parts in both groups
            ' are built or skipped together. This plate is DimSW by DimLen and DimSThk * 0.25
            ' thick. After the half turn it runs from X = -DimDep outward, reaching -0.09525 with
            ' the defaults.
            If DimSThk.Value * 0.25 > 0.0 Then
                translation = New Vector(-DimDep.Value, 0, 0)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformSurface1 * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                rangePos = New Collection(Of Position)
                rangePos.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                rangePos.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                rangePos.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                rangePos.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                rangePos.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))

                Dim surfaceCoverBox1 As New Projection3d(New LineString3d(rangePos), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                surfaceCoverBox1.Transform(transform)
                SimplePhysical.Outputs("SurfaceCoverBox1") = surfaceCoverBox1
            End If

            ' The second plate uses 70 percent of the first one's width and length and starts
            ' where the first ends, at -DimDep - DimSThk * 0.25, so with the defaults it spans X
            ' from -0.09525 to -0.1127125.
            If DimSThk.Value * 0.25 > 0.0 Then
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformSurface1 * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                rangePos = New Collection(Of Position)
                rangePos.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                rangePos.Add(New Position(0, DimSW.Value * 0.7 / 2, -(DimLen.Value * 0.7) / 2, False))
                rangePos.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
                rangePos.Add(New Position(0, -(DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2, False))
                rangePos.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))

                Dim surfaceCoverBox2 As New Projection3d(New LineString3d(rangePos), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                surfaceCoverBox2.Transform(transform)
                SimplePhysical.Outputs("SurfaceCoverBox2") = surfaceCoverBox2
            End If

            ' With the defaults the cylinder has radius DimLen * 0.2 / 2 = 0.012938125 and length
            ' DimSThk * 0.5 = 0.034925. It is placed at X = -DimDep - DimSThk * 0.5 and centred in
            ' Y and Z within its cover group.
            If DimSThk.Value * 0.5 > 0.0 Then
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, 0)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformSurface1 * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                Dim surfaceCylinder1 As Geometry3d = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)
                surfaceCylinder1.Transform(transform)
                SimplePhysical.Outputs("SurfaceCylinder1") = surfaceCylinder1
            End If

            ' The second cover group uses the opposite Y shift, -0.04683125 by default, which puts
            ' it against the other side of the enclosure.
            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface2 = GetTransformationMatrix(translation, rotation)

            ' This group has two cylinders instead of one, at Z = ±DimLen * 0.15, which is
            ' ±0.0194071875 with the defaults; their size and X placement match SurfaceCylinder1.
            If DimSThk.Value * 0.5 > 0.0 Then
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, DimLen.Value * 0.15)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformSurface2 * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                Dim surface2Cylinder1 As Geometry3d = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)
                surface2Cylinder1.Transform(transform)
                SimplePhysical.Outputs("Surface2Cylinder1") = surface2Cylinder1
            End If

            If DimSThk.Value * 0.5 > 0.0 Then
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.5, 0, -DimLen.Value * 0.15)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformSurface2 * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                Dim surface2Cylinder2 As Geometry3d = symbolGeomHelper.CreateCylinder(OccurrenceConnection, DimLen.Value * 0.2 / 2, DimSThk.Value * 0.5)
                surface2Cylinder2.Transform(transform)
                SimplePhysical.Outputs("Surface2Cylinder2") = surface2Cylinder2
            End If

            ' These two plates repeat SurfaceCoverBox1 and SurfaceCoverBox2 exactly, differing
            ' only in the xformSurface2 shift.
            If DimSThk.Value * 0.25 > 0.0 Then
                translation = New Vector(-DimDep.Value, 0, 0)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformSurface2 * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                rangePos = New Collection(Of Position)
                rangePos.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                rangePos.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                rangePos.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                rangePos.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                rangePos.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))

                Dim surfaceCover2Box1 As New Projection3d(New LineString3d(rangePos), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                surfaceCover2Box1.Transform(transform)
                SimplePhysical.Outputs("SurfaceCover2Box1") = surfaceCover2Box1
            End If

            If DimSThk.Value * 0.25 > 0.0 Then
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = xformSurface2 * transform
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                rangePos = New Collection(Of Position)
                rangePos.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
                rangePos.Add(New Position(0, DimSW.Value * 0.7 / 2, -(DimLen.Value * 0.7) / 2, False))
                rangePos.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
                rangePos.Add(New Position(0, -(DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2, False))
                rangePos.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))

                Dim surfaceCover2Box2 As New Projection3d(New LineString3d(rangePos), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                surfaceCover2Box2.Transform(transform)
                SimplePhysical.Outputs("SurfaceCover2Box2") = surfaceCover2Box2
            End If

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            xformMount = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            xformMount = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            xformMount = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            xformMount = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            xformMount = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            xformSurface2 = GetTransformationMatrix(translation, rotation)

        Catch ex As Exception
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Calculates all outputs of this assembly.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' _equipment is assigned first because the create and evaluate methods read it, and the
        ' CType cast throws if the occurrence is not Equipment. The outputs are then handled in
        ' the order DatumPoint1, CablePort1, CablePort2, each by the same rule: skip it if the
        ' user deleted it; create it if no output exists yet; otherwise re-evaluate it unless the
        ' user controls its behaviour. CanDeleteIndependently is then set to match
        ' IsBehaviorControlledByUser, so an output becomes independently deletable exactly when
        ' the user controls it.
        Try
            ' Get the equipment from the occurrence
            _equipment = CType(Occurrence, Equipment)

            ' Create the outputs
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' If there is no output, then this may be the first time running thru this code
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            If Not CablePort1.HasBeenDeletedByUser Then
                ' If there is no output, then this may be the first time running thru this code
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not CablePort2.HasBeenDeletedByUser Then
                ' If there is no output, then this may be the first time running thru this code
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Supporting Ports"

    ''' <summary>
    ''' Creates port number 1 for the equipment's part number with the equipment as its system, then
    ''' places it through EvaluateCablePort1, so first creation and later updates share one
    ''' placement routine.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, CType(_equipment, Ingr.SP3D.Common.Middle.ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        EvaluateCablePort1(cablePort)
        Return cablePort
    End Function

    ''' <summary>
    ''' Casts the stored output back to CablePort, sets its placement type and places it from the
    ''' local translation (-DimHubDist, 0, (DimLen + 2 * DimHubH) / 2) with a quarter turn about Y.
    ''' With the defaults that translation is (-0.01905, 0, 0.085328125).
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        ' Set Port Constraints
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Set the port location and orientation
        Dim translation As Vector = New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
        Dim rotation As Vector = New Vector(0, Math.PI * 0.5, 0)
        ' Combining with _equipment.Matrix carries the local placement into the equipment's
        ' placement, so the port follows the equipment when it moves or rotates; Location takes
        ' the combined origin and NormalVector takes the combined X axis.
        Dim portTransform As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, rotation), Matrix4X4)

        ' Update the Distribution Port's location and orientation
        cablePort.Location = portTransform.Origin
        cablePort.NormalVector = portTransform.XAxis

    End Sub

    ''' <summary>
    ''' Same as CreateCablePort1, but with port number 2 and EvaluateCablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 2, CType(_equipment, Ingr.SP3D.Common.Middle.ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        EvaluateCablePort2(cablePort)
        Return cablePort
    End Function

    ''' <summary>
    ''' Differs from EvaluateCablePort1 only in the Z offset, -(DimLen + 2 * DimHubH) / 2 =
    ''' -0.085328125 by default. The two ports therefore sit symmetrically at opposite Z ends with
    ''' the same rotation, and so with the same local normal direction.
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        ' Set Port Constraints
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Set the port location and orientation
        Dim translation As Vector = New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        Dim rotation As Vector = New Vector(0, Math.PI * 0.5, 0)
        Dim portTransform As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, rotation), Matrix4X4)

        ' Update the Distribution Port's location and orientation
        cablePort.Location = portTransform.Origin
        cablePort.NormalVector = portTransform.XAxis
    End Sub

#End Region

#Region "Shape Aspect"

    ''' <summary>
    ''' Creates the datum shape at the local origin under the name DatumPoint1, then positions it
    ''' through EvaluateDatumPoint1, so first creation and later updates go through the same call.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim origin As Position = New Position(0, 0, 0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), origin, False)
        Dim businessObject As BusinessObject = shape
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Re-anchors the datum shape at the origin relative to its parent on every evaluation. The
    ''' assignment from BusinessObject to GenericShape compiles only because Option Strict is Off,
    ''' and it throws at run time if the object is not a GenericShape.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        ' Set the Shape's Child Position
        Dim shape As GenericShape = businessObject
        Dim origin As Position = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(shape, origin)
    End Sub
#End Region

#Region "Math Functions"

    ''' <summary>
    ''' Thin wrapper over Math.Atan; the result is in radians.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region

#End Region

#Region "Weight and CG Implementation"
    ''' <summary>
    ''' Implements ICustomWeightCG; EvaluateAssembly calls it last, passing the occurrence.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region

#Region "Pipe Port Classes"

    ''' <summary>
    ''' Holds a copy of the properties read from a PipePortDef in plain public fields, with the
    ''' numeric codes kept as Long.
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
            ' FlangeProjection and SeatingDepth are copied only when TerminationClass is 5 and are
            ' set to 0 for any other class, while the combined fields
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are copied in every
            ' case.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            ' FlowDirection is converted with CInt and then widened into the Long field.
            FlowDirection = CInt(pipePortDef.FlowDirection)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is split into its numeric size and its unit string.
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

End Class
