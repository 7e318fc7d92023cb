'*******************************************************************************
' SymbolName: EDSSRHDeadEndTwoG
'
' Abstract: Electrical Dead-End-Two Guys. for Cable Entry 
'*******************************************************************************

Imports System.Collections.ObjectModel
Imports Ingr
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' EDSSRHDeadEndTwoG 
''' </summary>
<VariableOutputs(), CacheOption(CacheOptionType.Session), SymbolVersion("1.0.0.0")>
Public Class EDSSRHDeadEndTwoG : Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Builds a parametric electrical enclosure for cable entry. ConstructOutputs draws the solids
    ''' of the Physical aspect from the thirteen dimension inputs, and EvaluateAssembly creates or
    ''' refreshes the datum point and the cable port on the equipment occurrence. Each solid is
    ''' drawn in a local frame and then moved by a 4x4 matrix that GetTransformationMatrix builds
    ''' from a translation and three Euler angles. Some of those matrices are also multiplied by a
    ''' shared base matrix that shifts a group of parts along Y. EvaluateAssembly stores the
    ''' occurrence in _equipment before the create and evaluate helpers run, because the cable port
    ''' reads its part number and placement matrix from it. A solid is skipped when its guarding
    ''' length or thickness expression is not positive, except the two trapezoid prisms, which are
    ''' always built.
    ''' </summary>
    Private _equipment As Equipment
    ''' <summary>
    ''' Catalog part input at index 1. The dimension inputs follow at indices 2 to 14, and each
    ''' InputDouble carries a name, a description and a default value.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Bolt diameter, halved to give the radius of both bolt cylinders, whose length is the mount
    ''' thickness.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble
    ''' <summary>
    ''' Half the Y spacing of the two bolts: Bolt1 sits at +DimBoltH and Bolt2 at -DimBoltH, so with
    ''' the default 0.0333375 they are 0.066675 apart in Y.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble
    ''' <summary>
    ''' Full Z spacing of the bolts. Each bolt sits at plus or minus half of it (0.0746125 for the
    ''' default) on opposite sides, so the pair lies on a diagonal.
    ''' </summary>
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble
    ''' <summary>
    ''' Outer depth of the enclosure along -X. Both cover plates start at x = -DimDep, and DimDep
    ''' minus DimInDep sets how far the enclosure box is set back from the origin.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)>
    Public DimDep As InputDouble
    ''' <summary>
    ''' Hub diameter, always scaled by 1.25 before use. Half of the scaled value is the hub cylinder
    ''' radius, 0.0079375 for the default, and the scaled value also widens Mount Box 2.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)>
    Public DimHubD As InputDouble
    ''' <summary>
    ''' X offset of the hub axis. The hub cylinder and the cable port both sit at x = -DimHubDist,
    ''' so changing it moves the port together with the hub.
    ''' </summary>
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)>
    Public DimHubDist As InputDouble
    ''' <summary>
    ''' Hub height beyond the enclosure end. It lengthens the hub cylinder, places both mount boxes
    ''' at z = plus or minus (DimLen/2 + DimHubH), and sets their extrusion depth of 1.25 times this
    ''' value, which also guards them.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble
    ''' <summary>
    ''' Inside depth. The enclosure box is extruded by exactly this amount, because DimDep - (DimDep
    ''' - DimInDep) reduces to DimInDep, and the box is skipped when it is not positive.
    ''' </summary>
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)>
    Public DimInDep As InputDouble
    ''' <summary>
    ''' Enclosure length along Z. It sets the height of the enclosure and the cover plates, the hub
    ''' length and the port position, and, scaled by 0.7 or 0.75, the size of the strips, prisms and
    ''' triangular solids.
    ''' </summary>
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)>
    Public DimLen As InputDouble
    ''' <summary>
    ''' Mount thickness. It is the bolt cylinder length and the Z extent of both mount box profiles,
    ''' and the bolts are drawn only while it is positive.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)>
    Public DimMThk As InputDouble
    ''' <summary>
    ''' Surface cover thickness, used in fractions: 0.25 for each cover plate and 0.55 for the
    ''' raised strip and prism. Since 0.25 + 0.55 = 0.8, the strip ends exactly where the triangular
    ''' solids start, at 0.8 of it, and the triangles reach out to the full thickness.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0555625)>
    Public DimSThk As InputDouble
    ''' <summary>
    ''' Surface cover width in Y. The cover plates span all of it, the strips and triangles 0.2 of
    ''' it and Mount Box 1 a quarter, and the base shifts use (DimWid - DimSW)/2 to push each cover
    ''' set to one side of the enclosure.
    ''' </summary>
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble
    ''' <summary>
    ''' Enclosure width in Y. Only the enclosure profile and the two base shifts read it; with the
    ''' defaults each cover set is offset by plus or minus 0.04683125.
    ''' </summary>
    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)>
    Public DimWid As InputDouble

    ''' <summary>
    ''' Datum shape output. CreateDatumPoint1 creates it at the occurrence origin, and its datum
    ''' shape custom property is marked as not propagated.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"),
     CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.CustomPropertyNotPropagated)>
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Cable port output. CreateCablePort1 builds it and EvaluateCablePort1 places it at the lower
    ''' hub end; its nozzle orientation property is marked as propagated.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CustomPropertyPropagated)>
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Physical aspect. ConstructOutputs fills its Outputs by string key, with a distinct key for
    ''' each solid.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
#Region "Constructor"
    Public Sub New()

    End Sub
#End Region
#Region " GetTransformationMatrix function "
    ''' <summary>
    ''' Calculate the transformation matrix 
    ''' </summary>
    ''' <param name="translation">translation vector (latest local CS = global coordinate system)</param>
    ''' <param name="eulerAngles">local rotations around global axes in radian</param>
    ''' <returns>Transformation 4x4 Matrix</returns>
    ''' <remarks></remarks>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        ' Half angles are used because the rotation is first built as a unit quaternion from the
        ' X, Y and Z Euler angles, given in radians.
        Dim sin2 As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cos2 As Double = Math.Cos(eulerAngles.Y / 2)

        Dim sin3 As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cos3 As Double = Math.Cos(eulerAngles.Z / 2)

        Dim sin1 As Double = Math.Sin(eulerAngles.X / 2)
        Dim cos1 As Double = Math.Cos(eulerAngles.X / 2)

        Dim cos2cos3 As Double = cos2 * cos3
        Dim sin2sin3 As Double = sin2 * sin3

        ' qz carries the scalar part, and qw, qx and qy carry the X, Y and Z parts. With all
        ' angles zero this gives qz = 1 and the rest 0, so the rotation block below becomes the
        ' identity.
        Dim qw As Double = sin1 * cos2cos3 - cos1 * sin2sin3
        Dim qx As Double = cos1 * sin2 * cos3 + sin1 * cos2 * sin3
        Dim qy As Double = cos1 * cos2 * sin3 - sin1 * sin2 * cos3
        Dim qz As Double = cos1 * cos2cos3 + sin1 * sin2sin3

        Dim toReturn As New Matrix4X4()
        ' Indices 0 to 2 hold where the local X axis ends up, 4 to 6 the Y axis, 8 to 10 the Z
        ' axis and 12 to 14 the origin. Example: a rotation of pi about Y gives qx = 1 and the
        ' others 0, so indices 0 and 10 become -1 and index 5 stays 1, flipping X and Z.
        toReturn.SetIndexValue(0, qz * qz + qw * qw - qx * qx - qy * qy)
        toReturn.SetIndexValue(1, 2 * qw * qx + 2 * qz * qy)
        toReturn.SetIndexValue(2, 2 * qw * qy - 2 * qz * qx)
        toReturn.SetIndexValue(3, 0)

        toReturn.SetIndexValue(4, 2 * qw * qx - 2 * qz * qy)
        toReturn.SetIndexValue(5, qz * qz - qw * qw + qx * qx - qy * qy)
        toReturn.SetIndexValue(6, 2 * qx * qy + 2 * qz * qw)
        toReturn.SetIndexValue(7, 0)

        toReturn.SetIndexValue(8, 2 * qw * qy + 2 * qz * qx)
        toReturn.SetIndexValue(9, 2 * qx * qy - 2 * qz * qw)
        toReturn.SetIndexValue(10, qz * qz - qw * qw - qx * qx + qy * qy)
        toReturn.SetIndexValue(11, 0)

        ' The translation is stored unrotated, so a part turns about its own local origin and that
        ' origin is then placed at the given point.
        toReturn.SetIndexValue(12, translation.X)
        toReturn.SetIndexValue(13, translation.Y)
        toReturn.SetIndexValue(14, translation.Z)
        toReturn.SetIndexValue(15, 1)

        ' The function has no declared return type, so callers that need a Matrix4X4 rely on late
        ' binding or an explicit CType, as EvaluateCablePort1 does.
        Return toReturn
    End Function
#End Region
#Region "ConstructOutputs"
    'Symbol output definitions 
    ''' <summary>
    ''' Constructing the geometries
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ConstructOutputs()
        Try
            'declaration
            Dim oSymbolGeomHlpr As SymbolGeometryHelper
            Dim oPlacementPoint As Vector
            Dim oDirectionVector As Vector
            Dim stPoints As Collection(Of Position)
            Dim projBox As Projection3d

            ' Four matrices are reused across the parts. The body matrix is rebuilt for every
            ' solid, the TC body matrix is set to identity before the bolts, and the two base
            ' matrices hold the opposite Y shifts of the two surface cover sets.
            Dim oTPSymbolBdyTransform As Matrix4X4
            Dim oTCSymbolBdyTransform As Matrix4X4
            Dim oTPBaseTransform As Matrix4X4
            Dim oTCBaseTransform As Matrix4X4
            ' This one helper creates every cylinder and trapezoid. Its active matrix is reset to
            ' identity before each part, so a new solid stays in local coordinates and only the
            ' explicit Transform call places it.
            oSymbolGeomHlpr = New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper

            oTPSymbolBdyTransform = New Matrix4X4
            oTCSymbolBdyTransform = New Matrix4X4
            oTPBaseTransform = New Matrix4X4
            oTCBaseTransform = New Matrix4X4
            'end of declaration    


            'Enclosure
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                ' The enclosure's back face sits at x = -(DimDep - DimInDep). The pi turn about Y
                ' sends the +X extrusion toward -X, so with the defaults the box spans x from
                ' -0.009525 to -0.0777875.
                oPlacementPoint = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                oDirectionVector = New Vector(0, Math.PI, 0)
                ' The body matrix is rebuilt here from the placement and angles, so no placement
                ' carries over from a previous part.
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                ' Closed rectangle in the local YZ plane, DimWid wide in Y and DimLen tall in Z
                ' and centred on the origin. The fifth point repeats the first to close the loop,
                ' and because the outline is symmetric, the flip of Z by the rotation changes
                ' nothing.
                stPoints = New Collection(Of Position)
                stPoints.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                stPoints.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                stPoints.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                stPoints.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                stPoints.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))

                ' Create Projection3D
                projBox = New Projection3d(
                                               New LineString3d(stPoints),
                                               New Vector(1, 0, 0),
                                               DimDep.Value - (DimDep.Value - DimInDep.Value),
                                               True)

                'Transform to Active Position
                projBox.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("BodyBox1") = projBox
            End If
            'End of Enclosure


            'Hub Header
            If DimLen.Value + DimHubH.Value > 0 Then
                ' The hub stands on the top end of the enclosure, at z = DimLen/2 and x =
                ' -DimHubDist. The quarter turn about Y maps local X to -Z and local Z to +X.
                oPlacementPoint = New Vector(-DimHubDist.Value, 0, DimLen.Value / 2)
                oDirectionVector = New Vector(0, Math.PI / 2, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)

                'Create Cylinder
                Dim oCylBdy As Geometry3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection,
                                                                       DimHubD.Value * 1.25 / 2,
                                                                           DimLen.Value + DimHubH.Value)

                'Transform to Active Position
                oCylBdy.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("HubCylinder1") = oCylBdy
            End If
            'End of Hub Header


            'Bolt1
            oPlacementPoint = New Vector(0, 0, 0)
            ' Zero translation and zero angles give the identity, so multiplying the bolt and
            ' mount matrices by oTCSymbolBdyTransform below leaves them unchanged.
            oDirectionVector = New Vector(0, 0, 0)
            oTCSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
            ' Both bolts share this guard. A mount thickness that is not positive would give a
            ' cylinder with no length, so neither bolt is drawn.
            If (DimMThk.Value > 0) Then
                ' Bolt1 sits at (+DimBoltH, +DimBoltV/2) in YZ and Bolt2 at (-DimBoltH,
                ' -DimBoltV/2), so the pair lies on one diagonal of the mounting face.
                oPlacementPoint = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                oDirectionVector = New Vector(0, Math.PI, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTCSymbolBdyTransform * oTPSymbolBdyTransform


                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)

                'Create Cylinder
                Dim oCylBdy As Geometry3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection,
                                                                           DimBoltDia.Value / 2,
                                                                           DimMThk.Value)

                'Transform to Active Position
                oCylBdy.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("Bolt1") = oCylBdy
            End If
            'End of Bolt1

            'Bolt2
            If (DimMThk.Value > 0) Then
                ' Point reflection of Bolt1 through the origin in Y and Z, with the same radius,
                ' length and pi rotation about Y.
                oPlacementPoint = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                oDirectionVector = New Vector(0, Math.PI, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTCSymbolBdyTransform * oTPSymbolBdyTransform


                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)

                'Create Cylinder
                Dim oCylBdy As Geometry3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection,
                                                                           DimBoltDia.Value / 2,
                                                                           DimMThk.Value)

                'Transform to Active Position
                oCylBdy.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("Bolt2") = oCylBdy
            End If
            'End of Bolt2

            'Mount Box 1
            If DimHubH.Value * 1.25 > 0 Then
                ' Mount Box 1 is centred at y = DimSW/2 - DimSW/8 = 3/8 DimSW (0.0333375 with the
                ' defaults) and sits at the top of the hub, at z = DimLen/2 + DimHubH.
                oPlacementPoint = New Vector(-DimMThk.Value / 2, -DimSW.Value / 8 + DimSW.Value * 0.5,
                                             DimLen.Value / 2 + DimHubH.Value)
                'modified DimSW.Value/8 from DimSW.Value/4 on 19/04/2013
                ' aligned the SurfaceCoverBox1N and MountBox1N so that there are no gap between the 2 when assembled 19/04/13
                oDirectionVector = New Vector(0, Math.PI / 2, 0)
                ' The quarter turn about Y sends local X to -Z, so the box extrudes from its
                ' placement back toward the enclosure by 1.25 DimHubH. The profile's Z thickness
                ' then lies along world X, from -DimMThk to 0.
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTCSymbolBdyTransform * oTPSymbolBdyTransform

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                ' The profile is DimSW/4 wide in Y and DimMThk thick in Z, centred on the local
                ' origin.
                stPoints = New Collection(Of Position)
                stPoints.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False)) ' Rect1
                stPoints.Add(New Position(0, DimSW.Value / 4 / 2, -DimMThk.Value / 2, False))
                stPoints.Add(New Position(0, DimSW.Value / 4 / 2, DimMThk.Value / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value / 4) / 2, DimMThk.Value / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))

                ' Create Projection3D
                projBox = New Projection3d(
                                               New LineString3d(stPoints),
                                               New Vector(1, 0, 0),
                                                DimHubH.Value * 1.25,
                                               True)

                'Transform to Active Position
                projBox.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("MountBox1") = projBox
            End If
            'End of Mount Box1


            'Mount Box 2
            If DimHubH.Value * 1.25 > 0 Then
                ' Mount Box 2 is the lower counterpart, placed below the bottom end at z =
                ' -(DimLen/2 + DimHubH). It is shifted in Y to -DimSW/4 + 1.25 DimHubD/4, which is
                ' -0.01825625 with the defaults.
                oPlacementPoint = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + DimHubD.Value * 1.25 / 4, _
                                             -DimLen.Value / 2 - DimHubH.Value)
                ' The negative quarter turn sends local X to +Z, so this box extrudes upward
                ' toward the enclosure by the same 1.25 DimHubH.
                oDirectionVector = New Vector(0, -Math.PI / 2, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTCSymbolBdyTransform * oTPSymbolBdyTransform

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                stPoints = New Collection(Of Position)
                ' The width here is DimSW/2 plus 1.25 DimHubD/2, 0.0523875 with the defaults,
                ' which is wider than Mount Box 1 by the hub term.
                stPoints.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                stPoints.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                stPoints.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))

                projBox = New Projection3d(
                                               New LineString3d(stPoints),
                                               New Vector(1, 0, 0),
                                               DimHubH.Value * 1.25,
                                               True)

                'Transform to Active Position
                projBox.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("MountBox2") = projBox
            End If
            'End of Mount Box2


            'Surface Cover Box1
            oPlacementPoint = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            ' Pure Y shift of (DimWid - DimSW)/2 for the first surface cover set: the triangle,
            ' plate, strip and prism that follow. The second set uses the opposite shift, built
            ' before Extruded2Solid1.
            oTPBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
            ' Guards the triangle's extrusion length, DimSW * 0.2, which is positive exactly when
            ' DimSW is.
            If DimSW.Value * 0.2 > 0 Then
                ' The triangle starts at x = -DimDep - 0.8 DimSThk, the outer face of the raised
                ' strip. It sits at y = -0.5 DimSW and at the lower end of the strip, z = -0.35
                ' DimLen.
                oPlacementPoint = New Vector(-DimDep.Value - DimSThk.Value * 0.8, -DimSW.Value * 0.5, -DimLen.Value * 0.7 / 2)
                ' The quarter turn about Z sends the +X extrusion to +Y and local Y to -X. The
                ' solid therefore covers y from -0.5 to -0.3 DimSW, the same band as the strip,
                ' and rises 0.2 DimSThk outward toward -X.
                oDirectionVector = New Vector(0, 0, Math.PI / 2)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTPBaseTransform * oTPSymbolBdyTransform

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                stPoints = New Collection(Of Position)
                ' The triangle's vertices are the origin, a point 0.2 DimSThk out in local Y with
                ' a Z rise of sin(pi/4) times that, and a point 0.35 DimLen along Z. The last
                ' point repeats the first to close the outline.
                stPoints.Add(New Position(0, 0, 0))
                stPoints.Add(New Position(0, DimSThk.Value * 0.2, Math.Sin(Math.PI / 4) * (DimSThk.Value * 0.2)))
                stPoints.Add(New Position(0, 0, DimLen.Value * 0.7 / 2))
                stPoints.Add(New Position(0, 0, 0))
                'Create Extruded Solid
                projBox = New Projection3d(
                                            New LineString3d(stPoints),
                                            New Vector(1, 0, 0),
                                            DimSW.Value * 0.2,
                                            True)

                'Transform to Active Position
                projBox.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("ExtrudedSolid1") = projBox
            End If
            'End of Surface Cover Box1


            'Surface Cover Box2
            If DimSThk.Value * 0.25 > 0 Then

                ' The cover plate starts on the enclosure's outer face at x = -DimDep and, flipped
                ' by pi about Y, extends outward by 0.25 DimSThk. It is stored under the key
                ' SurfaceCoverBox1.
                oPlacementPoint = New Vector(-DimDep.Value, 0, 0)
                oDirectionVector = New Vector(0, Math.PI, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTPBaseTransform * oTPSymbolBdyTransform

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                ' Full cover outline, DimSW wide and DimLen tall, centred so that the base shift
                ' alone sets its Y position.
                stPoints = New Collection(Of Position)
                stPoints.Add(New Position(0, -(DimSW.Value / 2), -(DimLen.Value / 2), False))
                stPoints.Add(New Position(0, DimSW.Value / 2, -(DimLen.Value / 2), False))
                stPoints.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value / 2), DimLen.Value / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value / 2), -(DimLen.Value / 2), False))

                ' Create Projection3D
                projBox = New Projection3d(
                                               New LineString3d(stPoints),
                                               New Vector(1, 0, 0),
                                               DimSThk.Value * 0.25,
                                               True)

                'Transform to Active Position
                projBox.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("SurfaceCoverBox1") = projBox
            End If
            'End of Surface Cover Box2


            'Surface Cover Box3 & Surface Cover Prism1
            If DimSThk.Value * 0.55 > 0 Then
                ' The raised strip starts where the plate ends, at x = -DimDep - 0.25 DimSThk, and
                ' is centred at y = 0.1 DimSW - 0.5 DimSW = -0.4 DimSW. It is stored under the key
                ' SurfaceCoverBox2.
                oPlacementPoint = New Vector(-DimDep.Value - DimSThk.Value * 0.25,
                                             DimSW.Value * 0.2 / 2 - DimSW.Value * 0.5, 0)
                oDirectionVector = New Vector(0, Math.PI, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTPBaseTransform * oTPSymbolBdyTransform
                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                ' The strip is 0.2 DimSW by 0.7 DimLen and is extruded 0.55 DimSThk, so its outer
                ' face lands at -DimDep - 0.8 DimSThk, where the triangle begins.
                stPoints = New Collection(Of Position)
                stPoints.Add(New Position(0, -(DimSW.Value * 0.2) / 2, -(DimLen.Value * 0.7) / 2, False))
                stPoints.Add(New Position(0, DimSW.Value * 0.2 / 2, -(DimLen.Value * 0.7) / 2, False))
                stPoints.Add(New Position(0, DimSW.Value * 0.2 / 2, (DimLen.Value * 0.7) / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value * 0.2) / 2, (DimLen.Value * 0.7) / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value * 0.2) / 2, -(DimLen.Value * 0.7) / 2, False))

                ' Create Projection3D
                projBox = New Projection3d(
                                               New LineString3d(stPoints),
                                               New Vector(1, 0, 0),
                                               DimSThk.Value * 0.55,
                                               True)

                'Transform to Active Position
                projBox.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("SurfaceCoverBox2") = projBox

            End If
            Dim bDoSurfaceCoverPrism1 As Boolean

            ' The flag is set to True just before it is tested, so the prism is built whatever the
            ' dimension values.
            bDoSurfaceCoverPrism1 = True
            If bDoSurfaceCoverPrism1 Then
                ' The prism shares the strip's starting depth but is centred at y = 0 before the
                ' base shift.
                oPlacementPoint = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                oDirectionVector = New Vector(0, Math.PI, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTPBaseTransform * oTPSymbolBdyTransform

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)

                ' The helper is given 0.6 DimSW and 0.75 DimLen, then 0.5 DimSW and 0.7 DimLen,
                ' and a height of 0.55 DimSThk, the same depth as the raised strip.
                Dim oPrism As Geometry3d =
                     oSymbolGeomHlpr.CreateTrapezoid(Me.OccurrenceConnection,
                                                             DimSW.Value * 0.6,
                                                             DimLen.Value * 0.75,
                                                             DimSW.Value * 0.5,
                                                             DimLen.Value * 0.7,
                                                             DimSThk.Value * 0.55, True)

                ' Read with the same index layout as GetTransformationMatrix, this permutation
                ' sends X to Y, Y to Z and Z to X. It is combined with the body transform so the
                ' trapezoid, built in the helper's own axes, lines up with the cover.
                Dim stylesRotationMatrix = New Matrix4X4(New Double() {0, 1, 0, 0,
                                                                       0, 0, 1, 0,
                                                                       1, 0, 0, 0,
                                                                       0, 0, 0, 1}, True)
                oPrism.Transform(oTPSymbolBdyTransform * stylesRotationMatrix)

                SimplePhysical.Outputs("SurfaceCoverPrism1") = oPrism
            End If
            'End of Surface Cover Prism1


            'Extruded2Soild
            oPlacementPoint = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            ' Opposite Y shift, (DimSW - DimWid)/2, so the second cover set below lands on the
            ' other side of the enclosure. oTPBaseTransform keeps the first set's shift.
            oTCBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
            If DimSW.Value * 0.2 > 0 Then
                ' Same placement and rotation as ExtrudedSolid1; only the base matrix it is
                ' combined with differs.
                oPlacementPoint = New Vector(-DimDep.Value - DimSThk.Value * 0.8, -DimSW.Value * 0.5, -DimLen.Value * 0.7 / 2)
                oDirectionVector = New Vector(0, 0, Math.PI / 2)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTCBaseTransform * oTPSymbolBdyTransform

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                stPoints = New Collection(Of Position)
                stPoints.Add(New Position(0, 0, 0))
                stPoints.Add(New Position(0, DimSThk.Value * 0.2, Math.Sin(Math.PI / 4) * (DimSThk.Value * 0.2)))
                stPoints.Add(New Position(0, 0, DimLen.Value * 0.7 / 2))
                stPoints.Add(New Position(0, 0, 0))
                'Create Extruded Solid
                projBox = New Projection3d(
                                            New LineString3d(stPoints),
                                            New Vector(1, 0, 0),
                                            DimSW.Value * 0.2,
                                            True)

                'Transform to Active Position
                projBox.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("Extruded2Solid1") = projBox
            End If
            'End of Extruded2Soild

            'SurfaceCover2Box1
            If DimSThk.Value * 0.25 > 0 Then
                ' Second cover plate, with the same outline and depth as SurfaceCoverBox1 but
                ' combined with the opposite base shift.
                oPlacementPoint = New Vector(-DimDep.Value, 0, 0)
                oDirectionVector = New Vector(0, Math.PI, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTCBaseTransform * oTPSymbolBdyTransform

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                stPoints = New Collection(Of Position)
                stPoints.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                stPoints.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                stPoints.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                stPoints.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                stPoints.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))


                ' Create Projection3D
                projBox = New Projection3d(
                                               New LineString3d(stPoints),
                                               New Vector(1, 0, 0),
                                               DimSThk.Value * 0.25,
                                               True)

                'Transform to Active Position
                projBox.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("SurfaceCover2Box1") = projBox
            End If
            'End of SurfaceCover2Box1

            'SurfaceCover2Box2 & SurfaceCover2Prism1
            If DimSThk.Value * 0.55 > 0 Then
                ' Second raised strip, matching SurfaceCoverBox2 in size, position and depth apart
                ' from the base shift.
                oPlacementPoint = New Vector(-DimDep.Value - DimSThk.Value * 0.25,
                                             DimSW.Value * 0.2 / 2 - DimSW.Value * 0.5, 0)
                oDirectionVector = New Vector(0, Math.PI, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTCBaseTransform * oTPSymbolBdyTransform
                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                stPoints = New Collection(Of Position)
                stPoints.Add(New Position(0, -(DimSW.Value * 0.2) / 2, -(DimLen.Value * 0.7) / 2, False))
                stPoints.Add(New Position(0, DimSW.Value * 0.2 / 2, -(DimLen.Value * 0.7) / 2, False))
                stPoints.Add(New Position(0, DimSW.Value * 0.2 / 2, (DimLen.Value * 0.7) / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value * 0.2) / 2, (DimLen.Value * 0.7) / 2, False))
                stPoints.Add(New Position(0, -(DimSW.Value * 0.2) / 2, -(DimLen.Value * 0.7) / 2, False))

                ' Create Projection3D
                projBox = New Projection3d(
                                               New LineString3d(stPoints),
                                               New Vector(1, 0, 0),
                                               DimSThk.Value * 0.55,
                                               True)

                'Transform to Active Position
                projBox.Transform(oTPSymbolBdyTransform)
                SimplePhysical.Outputs("SurfaceCover2Box2") = projBox

            End If
            'End of SurfaceCover2Box2 & SurfaceCover2Prism1

            Dim bDoSurfaceCover2Prism1 As Boolean

            ' Set to True just before the test, as for the first prism, so this prism is also
            ' built without a dimension guard.
            bDoSurfaceCover2Prism1 = True
            If bDoSurfaceCover2Prism1 Then
                oPlacementPoint = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                oDirectionVector = New Vector(0, Math.PI, 0)
                oTPSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)
                oTPSymbolBdyTransform = oTCBaseTransform * oTPSymbolBdyTransform

                ' Set the active transformation matrix to identity matrix
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)

                Dim oPrism As Geometry3d =
                     oSymbolGeomHlpr.CreateTrapezoid(Me.OccurrenceConnection,
                                                             DimSW.Value * 0.6,
                                                             DimLen.Value * 0.75,
                                                             DimSW.Value * 0.5,
                                                             DimLen.Value * 0.7,
                                                             DimSThk.Value * 0.55, True)

                Dim stylesRotationMatrix = New Matrix4X4(New Double() {0, 1, 0, 0,
                                                                       0, 0, 1, 0,
                                                                       1, 0, 0, 0,
                                                                       0, 0, 0, 1}, True)
                ' Same axis permutation and trapezoid sizes as SurfaceCoverPrism1, combined here
                ' with oTCBaseTransform.
                oPrism.Transform(oTPSymbolBdyTransform * stylesRotationMatrix)

                SimplePhysical.Outputs("SurfaceCover2Prism1") = oPrism
            End If
            'End of SurfaceCover2Prism1
            'End of Surface Cover

            'ConsData2
            oPlacementPoint = New Vector(0, 0, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTPBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, 0, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTPBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, 0, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTPBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, 0, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTPBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, 0, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCSymbolBdyTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTPBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            oPlacementPoint = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oDirectionVector = New Vector(0, 0, 0)
            oTCBaseTransform = GetTransformationMatrix(oPlacementPoint, oDirectionVector)

            'End of ConsData2        


        Catch ex As Exception
            ' Any custom exception handling can be included here in addition to the logging inside the ConstructOutputs method of the base class
            Throw ' Rethrowing the exception so that it is logged in the base class.
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Called by framework when Equipment is modified.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub EvaluateAssembly()
        ' _equipment must be assigned first, because CreateCablePort1 and EvaluateCablePort1 read
        ' its part number and matrix. DirectCast throws if the occurrence is not an Equipment, and
        ' the Catch rethrows that.
        Try
            ' Get the occurrence for the custom assembly 
            _equipment = DirectCast(Me.Occurrence, Equipment)


            'Symbol output definitions
            ' DatumPoint1
            ' if the user has not deleted this output
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                ' A new output is created only when none exists. An existing one is re-evaluated
                ' only while the user has not taken control of its behaviour, so user changes are
                ' left as they are.
                If Me.DatumPoint1.Output Is Nothing Then
                    ' create the output
                    Me.DatumPoint1.Output = Me.CreateDatumPoint1()
                ElseIf Not Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                    ' evaluate the business object output created by the parent class
                    Me.EvaluateDatumPoint1(Me.DatumPoint1.Output)
                End If
                ' set the output so that the custom assembly manages its deletion and user selectability
                ' this property will be set to false if the user has changed part data or updated ports on any of the current outputs
                ' until then the custom assembly is free to update the output at will since its lifetime is still controlled by the custom assembly
                Me.DatumPoint1.CanDeleteIndependently = MyBase.IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If
            ' CablePort1
            ' if the user has not deleted this output
            If Not Me.CablePort1.HasBeenDeletedByUser Then
                ' Same create-or-evaluate rule as DatumPoint1. Re-evaluation moves the port to
                ' follow the current DimHubDist, DimLen and DimHubH and the equipment matrix.
                If Me.CablePort1.Output Is Nothing Then
                    ' create the output
                    Me.CablePort1.Output = Me.CreateCablePort1()
                ElseIf Not Me.IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                    ' evaluate the business object output created by the parent class
                    Me.EvaluateCablePort1(Me.CablePort1.Output)
                End If
                ' set the output so that the custom assembly manages its deletion and user selectability
                ' this property will be set to false if the user has changed part data or updated ports on any of the current outputs
                ' until then the custom assembly is free to update the output at will since its lifetime is still controlled by the custom assembly
                Me.CablePort1.CanDeleteIndependently = MyBase.IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If

            'compute the CG and weight values 
            EvaluateWeightCG(Occurrence)


        Catch ex As Exception
            ' Any custom exception handling can be included here in addition to the logging inside the EvaluateAssembly method of the base class
            Throw ' Re-throwing the exception so that it is logged in the base class.
        End Try

    End Sub
#Region " Create and Evaluate.... "
    ' Code is generated for each dependent object and a create and evaluate function is added
    ' the custom code can be added to the ConstructOutputs or EvaluateAssembly method called in the create and the evaluate method
    ''' <summary>
    ''' Creates the cable port output
    ''' </summary>
    ''' <returns>The created cable port</returns>
    ''' <remarks></remarks>
    Private Function CreateCablePort1() As BusinessObject
        ' Create the Cable Port
        Dim cablePort As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, DirectCast(_equipment, Ingr.SP3D.Common.Middle.ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = Me.CablePort1.Output

        ' Evaluate the Output
        Dim bO As BusinessObject = cablePort
        ' Creation runs the same evaluate step that later updates use, so a new port and a
        ' refreshed port get identical placement.
        EvaluateCablePort1(bO)
        ' return the created business object

        Return bO
    End Function
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort = DirectCast(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)
        ' The placement type is set on every evaluation, before the location and normal are
        ' written.
        cablePort.PortConstraint.PortPlacementType = Ingr.SP3D.Equipment.Middle.PortPlacementType.WithPlacement

        'PortLocation
        Dim oPlacementPoint As Vector = New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        ' The port sits at the lower hub end, at x = -DimHubDist and z = -(DimLen + 2 DimHubH)/2.
        ' With the defaults that is (-0.01905, 0, -0.085328125) in the equipment's frame.
        Dim oDirectionVector As Vector = New Vector(0, Math.PI / 2, 0)
        ' Multiplying by the equipment matrix carries the local port frame into model coordinates,
        ' so the port follows the equipment when it is moved or rotated.
        Dim oPortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oPlacementPoint, oDirectionVector), Matrix4X4)

        'Evaluate position
        cablePort.Location = oPortMatrix.Origin
        ' The quarter turn about Y maps local X to (0,0,-1), so in the equipment's own frame the
        ' port normal points down along -Z, away from the enclosure.
        cablePort.NormalVector = oPortMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Creates the datum point output
    ''' </summary>
    ''' <returns>The created datum shape</returns>
    ''' <remarks></remarks>
    Private Function CreateDatumPoint1() As BusinessObject
        ' create the datum shape
        Dim originPosition As New Position(0, 0, 0)
        ' Datum shape at the local origin with no axis direction, placed in the Center aspect.
        Dim headerDatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1",
                                                            AspectID.Center,
                                                            AxisDirection.None,
                                                            originPosition,
                                                            False)
        ' evaluate the geometry
        Dim bO As BusinessObject = headerDatumPoint1
        ' The new shape is evaluated right away, so it gets the same placement call as a
        ' re-evaluated one.
        EvaluateDatumPoint1(bO)

        ' return the created business object
        Return bO
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim headerDatumPoint1 As GenericShape = DirectCast(businessObject, GenericShape)
        Dim originPosition As New Position(0, 0, 0)
        ' The local origin is passed again on each evaluation, so the datum is re-placed from the
        ' same point every time the assembly is evaluated.
        SetChildPositonRelativeToParent(headerDatumPoint1, originPosition)
    End Sub
#End Region
#Region " Math Support Functions "
    ''' <summary>
    ''' Arctan function
    ''' </summary>
    ''' <param name="d">value</param>
    ''' <returns>angle in radian</returns>
    ''' <remarks></remarks>
    Private Function ArcTan(d As Double) As Double

        ' Math.Atan returns radians between -pi/2 and pi/2, so the quadrant of the original angle
        ' cannot be recovered.
        Return Math.Atan(d)

    End Function
#End Region
#Region "Support Functions"
#Region "Pipe Port"
    ''' <summary>
    ''' Plain copy of a PipePortDef's end, flange, liner, NPD, rating and termination values, taken
    ''' once in the constructor.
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

        Sub New(ByVal pipePortDef As PipePortDef)

            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth keep their source values only for termination
            ' class 5 and are zero otherwise. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are copied for every class.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset ' (Ref. manual, p. 29)
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth ' (Ref. manual, p. 56)
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            Me.FlowDirection = pipePortDef.FlowDirection
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The NPD size and its unit text are stored in separate fields, so the number must
            ' always be read together with NPDUnitType.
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
#End Region
#End Region


    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
