' Builds the parametric 3D shape of an electrical enclosure and manages its connection points.
' ConstructOutputs places each solid in local coordinates and moves it with a matrix from
' GetTransformationMatrix. The solids are a box body, a through cylinder, two bolts, two mounting
' blocks and two identical surface-cover groups shifted to opposite sides in Y. Most solids are
' added only when a dimension they depend on is positive. EvaluateAssembly then creates or
' refreshes a datum point and two cable ports whose placement repeats the cylinder's placement at
' both of its ends. The class stores the equipment occurrence in _equipment first, and the port
' helpers read it afterwards.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle


''' <summary>
''' The physical outputs below are written into the aspect inside If blocks that test input
''' dimensions, so the set of named solids can differ from one set of inputs to the next.
''' </summary>
<CacheOption(CType(4, CacheOptionType))> _
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class EDSSRHThruFeedTwoG

    Inherits EquipmentAssemblyDefinition

    Implements ICustomWeightCG

#Region "Class Members"
    ''' <summary>
    ''' Set at the start of EvaluateAssembly from Occurrence. The cable-port helpers read its part
    ''' number and matrix, so they only work after that assignment.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Input Definitions"
    ''' <summary>
    ''' Catalog part input at index 1. The numeric dimensions follow from index 2 onward, in the
    ''' order of their attribute indices.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Each InputDouble gives an index, a parameter name, a description and a default value. The
    ''' worked numbers in the comments below use these defaults.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> _
    Public DimBoltDia As InputDouble

    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> _
    Public DimBoltH As InputDouble

    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> _
    Public DimBoltV As InputDouble

    ''' <summary>
    ''' Together with DimInDep, this sets the body placement. The body box is DimInDep deep and ends
    ''' at X = -DimDep, so its front face sits at X = -(DimDep - DimInDep). With the defaults that
    ''' is 0.0777875 - 0.0682625 = 0.009525.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> _
    Public DimDep As InputDouble

    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> _
    Public DimHubD As InputDouble

    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> _
    Public DimHubDist As InputDouble

    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> _
    Public DimHubH As InputDouble

    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> _
    Public DimInDep As InputDouble

    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> _
    Public DimLen As InputDouble

    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> _
    Public DimMThk As InputDouble

    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0555625)> _
    Public DimSThk As InputDouble

    ''' <summary>
    ''' DimSW and DimWid together set how far each surface cover is shifted sideways: (DimWid -
    ''' DimSW) / 2 in opposite Y directions.
    ''' </summary>
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> _
    Public DimSW As InputDouble

    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)> _
    Public DimWid As InputDouble
#End Region


#Region "Output Definitions"

    ''' <summary>
    ''' The three assembly outputs are not solids. EvaluateAssembly creates and updates them one by
    ''' one, while the solids go into the SimplePhysical aspect.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Both cable ports share the same custom-property setting. They differ only in port number and
    ''' in the sign of their Z position.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort2 As AssemblyOutput

#End Region

#Region "Aspect Definitions"
    ''' <summary>
    ''' ConstructOutputs stores every solid in this aspect's Outputs collection, keyed by name.
    ''' Writing again under a name already used replaces the earlier solid.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition
#End Region

#Region "Helper Function"
    ''' <summary>
    ''' Helper function to get the orientation matrix
    ''' </summary>
    ''' <param name="translation">translation</param>
    ''' <param name="eulerAngles">euler angles</param>
    ''' <returns>Transformation Matrix</returns>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Y feeds the sa/ca pair, Z feeds sb/cb and X feeds sc/cc, and each uses a half angle. The
        ' angle vector therefore holds rotations about X, Y and Z in radians, not a direction.
        Dim sa As Double = Math.Sin(eulerAngles.Y / 2)
        Dim ca As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sb As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cb As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sc As Double = Math.Sin(eulerAngles.X / 2)
        Dim cc As Double = Math.Cos(eulerAngles.X / 2)
        Dim cacb As Double = ca * cb
        Dim sasb As Double = sa * sb
        ' q0..q3 form a unit quaternion from the three half-angle pairs, with q3 as the scalar
        ' part. Zero angles give q3 = 1 and the rest 0, so the matrix is a pure translation.
        Dim q0 As Double = sc * cacb - cc * sasb
        Dim q1 As Double = cc * sa * cb + sc * ca * sb
        Dim q2 As Double = cc * ca * sb - sc * sa * cb
        Dim q3 As Double = cc * cacb + sc * sasb

        Dim orientation As Matrix4X4 = New Matrix4X4

        ' Entries 0-2, 4-6 and 8-10 hold the rotation. For angles (0, π, 0) the quaternion is q1 =
        ' 1 and the rest 0, so entries 0 and 10 become -1 and entry 5 becomes 1: a half turn about
        ' Y that negates X and Z. For (0, π/2, 0), entries 0-2 come out (0, 0, -1) and entries
        ' 8-10 come out (1, 0, 0).
        orientation.SetIndexValue(0, q3 * q3 + q0 * q0 - q1 * q1 - q2 * q2)
        orientation.SetIndexValue(1, 2 * q0 * q1 + 2 * q3 * q2)
        orientation.SetIndexValue(2, 2 * q0 * q2 - 2 * q3 * q1)
        orientation.SetIndexValue(3, 0)
        orientation.SetIndexValue(4, 2 * q0 * q1 - 2 * q3 * q2)
        orientation.SetIndexValue(5, q3 * q3 - q0 * q0 + q1 * q1 - q2 * q2)
        orientation.SetIndexValue(6, 2 * q1 * q2 + 2 * q3 * q0)
        orientation.SetIndexValue(7, 0)
        orientation.SetIndexValue(8, 2 * q0 * q2 + 2 * q3 * q1)
        orientation.SetIndexValue(9, 2 * q1 * q2 - 2 * q3 * q0)
        orientation.SetIndexValue(10, q3 * q3 - q0 * q0 - q1 * q1 + q2 * q2)
        orientation.SetIndexValue(11, 0)
        ' The translation goes into entries 12-14 and entry 15 is 1. The rotation is applied to a
        ' shape first, and the shape is then moved to this origin.
        orientation.SetIndexValue(12, translation.X)
        orientation.SetIndexValue(13, translation.Y)
        orientation.SetIndexValue(14, translation.Z)
        orientation.SetIndexValue(15, 1.0)

        Return orientation
    End Function

#End Region

    ''' <summary>
    ''' Constructs the Equipment output.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' Each solid is built and assigned in sequence. If one step throws, the solids after it
        ' are not assigned in this call.
        Try

            Dim oTempGeometry As Geometry3d
            Dim oEqpGeomOrigin As Vector
            Dim oEqpGeomDirection As Vector
            ' One helper creates every cylinder and trapezoid. Its active matrix is reset before
            ' each shape so no earlier placement carries over, and the real placement is applied
            ' afterwards through Transform.
            Dim oHelper As New SymbolGeometryHelper

            'Get the EdsszRhThruFeed Geometries
            Dim EdsszRhThruFeed As New Matrix4X4
            ' Scratch matrix reused for every piece. It is always fully reassigned before use, so
            ' no value leaks from one solid to the next.
            Dim GeometryPerpendicularToEdsszRhThruFeed As New Matrix4X4
            Dim SurfaceCover As New Matrix4X4
            Dim SurfaceCover2 As New Matrix4X4

            ' The left side simplifies to DimInDep, so the body box is built only when the inside
            ' depth is positive.
            If (DimDep.Value - (DimDep.Value - DimInDep.Value)) > 0 Then

                ' The profile is extruded along +X by DimInDep, then turned half a turn about Y
                ' and moved to this origin. With the defaults, X in [0, 0.0682625] maps to
                ' [-0.0777875, -0.009525], ending exactly at -DimDep.
                oEqpGeomOrigin = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                oEqpGeomDirection = New Vector(0, Math.PI, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())


                'Define LineString Geometry - Arbitrary geometry with Origin at input point and Z upward
                Dim points As New Collection(Of Position)
                ' Closed rectangle in the local YZ plane, DimWid wide in Y and DimLen tall in Z,
                ' centred on the origin. The fifth point repeats the first to close the loop.
                points.Add(New Position(0, (-DimWid.Value / 2), (-DimLen.Value / 2), False))
                points.Add(New Position(0, (DimWid.Value / 2), (-DimLen.Value / 2), False))
                points.Add(New Position(0, (DimWid.Value / 2), (DimLen.Value / 2), False))
                points.Add(New Position(0, (-DimWid.Value / 2), (DimLen.Value / 2), False))
                points.Add(New Position(0, (-DimWid.Value / 2), (-DimLen.Value / 2), False))

                'Create the Projection
                oTempGeometry = New Projection3d(New LineString3d(points), New Vector(1.0, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                ' Placement applied after creation, so the profile itself stays centred at the
                ' origin.
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("BodyBox1") = oTempGeometry

            End If

            ' The hub cylinder's length is DimLen plus a hub height at each end. It is skipped
            ' only when that total is not positive.
            If (DimLen.Value + 2 * DimHubH.Value) > 0 Then

                ' Same origin and quarter turn about Y as CablePort1. The length, DimLen + 2 *
                ' DimHubH, equals the distance between the two port positions at Z = ±(DimLen + 2
                ' * DimHubH) / 2. With the defaults that is 0.17065625, with ports at
                ' ±0.085328125.
                oEqpGeomOrigin = New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
                oEqpGeomDirection = New Vector(0, Math.PI / 2, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())

                ' The radius is a quarter larger than half DimHubD. With the defaults, 0.0127 *
                ' 1.25 / 2 = 0.0079375.
                oTempGeometry = oHelper.CreateCylinder(Me.OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + 2 * DimHubH.Value)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("HubCylinder1") = oTempGeometry

            End If

            'EdsszRhThruFeed base matrix defined
            oEqpGeomOrigin = New Vector(0, 0, 0)
            ' Zero angles and a zero origin make this the identity matrix. Multiplying by it in
            ' the bolt and mount-block steps leaves their matrices unchanged.
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            EdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)


            ' Both bolts share this gate, since their length is DimMThk. A zero or negative mount
            ' thickness drops both.
            If DimMThk.Value > 0 Then

                ' The bolts sit at diagonally opposite corners, (+DimBoltH, +DimBoltV/2) here and
                ' (-DimBoltH, -DimBoltV/2) for the second. With the defaults that is Y =
                ' ±0.0333375 and Z = ±0.0746125.
                oEqpGeomOrigin = New Vector(0, DimBoltH.Value, (DimBoltV.Value) / 2)
                oEqpGeomDirection = New Vector(0, Math.PI, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the EdsszRhThruFeed Geometry Matrix to the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = EdsszRhThruFeed * GeometryPerpendicularToEdsszRhThruFeed

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())

                oTempGeometry = oHelper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("Bolt1") = oTempGeometry

            End If


            If DimMThk.Value > 0 Then

                ' Mirror of Bolt1 through the origin, with the same half-turn orientation and
                ' size.
                oEqpGeomOrigin = New Vector(0, -DimBoltH.Value, -(DimBoltV.Value) / 2)
                oEqpGeomDirection = New Vector(0, Math.PI, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the EdsszRhThruFeed Geometry Matrix to the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = EdsszRhThruFeed * GeometryPerpendicularToEdsszRhThruFeed

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())

                oTempGeometry = oHelper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("Bolt2") = oTempGeometry


            End If


            ' DimHubH * 1.25 is also the extrusion length, so this test amounts to DimHubH > 0.
            ' MountBox2 uses the same gate.
            If DimHubH.Value * 1.25 > 0 Then

                ' Z = DimLen / 2 + DimHubH puts the block at the same height as CablePort1,
                ' 0.085328125 with the defaults. Y = DimSW/4 - 1.25*DimHubD/4 is 0.022225 -
                ' 0.00396875 = 0.01825625.
                oEqpGeomOrigin = New Vector(-DimMThk.Value / 2, (DimSW.Value / 4 - DimHubD.Value * 1.25 / 4), (DimLen.Value / 2 + DimHubH.Value))
                oEqpGeomDirection = New Vector(0, Math.PI / 2, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the EdsszRhThruFeed Geometry Matrix to the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = EdsszRhThruFeed * GeometryPerpendicularToEdsszRhThruFeed

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())

                'Define LineString Geometry - Arbitrary geometry with Origin at input point and Z upward
                Dim points As New Collection(Of Position)
                ' The half-width in Y is (DimSW/2 + 1.25*DimHubD/2) / 2, giving a full width of
                ' 0.0523875 with the defaults. The height in Z is DimMThk, centred on the origin.
                points.Add(New Position(0, (-(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (-DimMThk.Value / 2), False))
                points.Add(New Position(0, ((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (-DimMThk.Value / 2), False))
                points.Add(New Position(0, ((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (DimMThk.Value / 2), False))
                points.Add(New Position(0, (-(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (DimMThk.Value / 2), False))
                points.Add(New Position(0, (-(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (-DimMThk.Value / 2), False))

                'Create the Projection geometry
                oTempGeometry = New Projection3d(New LineString3d(points), New Vector(1.0, 0, 0), DimHubH.Value * 1.25, True)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("MountBox1") = oTempGeometry

            End If

            If DimHubH.Value * 1.25 > 0 Then

                oEqpGeomOrigin = New Vector(-DimMThk.Value / 2, (-DimSW.Value / 4 + DimHubD.Value * 1.25 / 4), (-DimLen.Value / 2 - DimHubH.Value))
                ' Negative quarter turn and negated Y and Z, so this block sits at the CablePort2
                ' end and is extruded the opposite way from MountBox1.
                oEqpGeomDirection = New Vector(0, -Math.PI / 2, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the EdsszRhThruFeed Geometry Matrix to the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = EdsszRhThruFeed * GeometryPerpendicularToEdsszRhThruFeed

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())

                'Define LineString Geometry - Arbitrary geometry with Origin at input point and Z upward
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, (-(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (-DimMThk.Value / 2), False))
                points.Add(New Position(0, ((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (-DimMThk.Value / 2), False))
                points.Add(New Position(0, ((DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (DimMThk.Value / 2), False))
                points.Add(New Position(0, (-(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (DimMThk.Value / 2), False))
                points.Add(New Position(0, (-(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2), (-DimMThk.Value / 2), False))

                'Create the Projection geometry
                oTempGeometry = New Projection3d(New LineString3d(points), New Vector(1.0, 0, 0), DimHubH.Value * 1.25, True)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("MountBox2") = oTempGeometry

            End If


            ' Pure Y shift of (DimWid - DimSW) / 2, which is 0.04683125 with the defaults. Every
            ' piece of the first cover group is prefixed with it, so the whole group moves
            ' together.
            oEqpGeomOrigin = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            ' Gated on the extrusion length 0.2 * DimSW. The same factor reappears in the second
            ' group.
            If DimSW.Value * 0.2 > 0 Then

                ' X = -DimDep - 0.8 * DimSThk is the outer face of the cover stack, since the
                ' plate is 0.25 * DimSThk and the strip and prism are 0.55 * DimSThk. With the
                ' defaults that is -0.0777875 - 0.04445 = -0.1222375.
                oEqpGeomOrigin = New Vector(-DimDep.Value - DimSThk.Value * (0.8), -DimSW.Value * (0.5), (-DimLen.Value * (0.7) / 2))
                oEqpGeomDirection = New Vector(0, 0, Math.PI / 2)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the Surface Cover To Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = SurfaceCover * GeometryPerpendicularToEdsszRhThruFeed

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())

                ' Define LineString Geometry - Arbitrary geometry with Origin at input point and Z upward
                Dim points As New Collection(Of Position)

                ' Triangle closed back to the origin, with one corner at 0.2 * DimSThk in Y and
                ' sin(π/4) times that in Z, and another 0.35 * DimLen along Z. It is extruded 0.2
                ' * DimSW along X, then given a quarter turn about Z.
                points.Add(New Position(0, 0, 0))
                points.Add(New Position(0, DimSThk.Value * (0.2), Math.Sin(Math.PI / 4) * (DimSThk.Value * (0.2))))
                points.Add(New Position(0, 0, (DimLen.Value * (0.7) / 2)))
                points.Add(New Position(0, 0, 0))

                ' Create the Projection
                oTempGeometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimSW.Value * (0.2), True)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("ExtrudedSolid1") = oTempGeometry

            End If


            ' Flat plate the full DimSW by DimLen, 0.25 * DimSThk thick. As with the body box, the
            ' half turn about Y makes it run from X = -DimDep outward to -DimDep - 0.25 * DimSThk.
            If DimSThk.Value * 0.25 > 0 Then

                ' Starts at -DimDep, the back face of the body box, so the plate sits directly
                ' against it.
                oEqpGeomOrigin = New Vector(-DimDep.Value, 0, 0)
                oEqpGeomDirection = New Vector(0, Math.PI, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the Surface Cover To Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = SurfaceCover * GeometryPerpendicularToEdsszRhThruFeed

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())


                'Define LineString Geometry - Arbitrary geometry with Origin at input point and Z upward
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, (-DimSW.Value / 2), (-DimLen.Value / 2), False))
                points.Add(New Position(0, (DimSW.Value / 2), (-DimLen.Value / 2), False))
                points.Add(New Position(0, (DimSW.Value / 2), (DimLen.Value / 2), False))
                points.Add(New Position(0, (-DimSW.Value / 2), (DimLen.Value / 2), False))
                points.Add(New Position(0, (-DimSW.Value / 2), (-DimLen.Value / 2), False))

                'Create the Projection
                oTempGeometry = New Projection3d(New LineString3d(points), New Vector(1.0, 0, 0), DimSThk.Value * 0.25, True)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("SurfaceCoverBox1") = oTempGeometry

            End If

            ' Narrow strip 0.2 * DimSW by 0.7 * DimLen, 0.55 * DimSThk deep, stacked on the outer
            ' face of the plate.
            If DimSThk.Value * 0.55 > 0 Then

                ' The Y centre is 0.1 * DimSW - 0.5 * DimSW = -0.4 * DimSW, so the strip spans Y
                ' from -0.5 * DimSW to -0.3 * DimSW along one edge. With the defaults that is
                ' -0.04445 to -0.02667.
                oEqpGeomOrigin = New Vector(-DimDep.Value - DimSThk.Value * 0.25, (DimSW.Value * 0.2 / 2 - DimSW.Value * 0.5), 0)
                oEqpGeomDirection = New Vector(0, Math.PI, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the Surface Cover To Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = SurfaceCover * GeometryPerpendicularToEdsszRhThruFeed

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())


                'Define LineString Geometry - Arbitrary geometry with Origin at input point and Z upward
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, (-(DimSW.Value * 0.2) / 2), (-(DimLen.Value * 0.7) / 2), False))
                points.Add(New Position(0, (DimSW.Value * 0.2 / 2), (-(DimLen.Value * 0.7) / 2), False))
                points.Add(New Position(0, (DimSW.Value * 0.2 / 2), (DimLen.Value * 0.7 / 2), False))
                points.Add(New Position(0, (-(DimSW.Value * 0.2) / 2), (DimLen.Value * 0.7 / 2), False))
                points.Add(New Position(0, (-(DimSW.Value * 0.2) / 2), (-(DimLen.Value * 0.7) / 2), False))

                'Create the Projection
                oTempGeometry = New Projection3d(New LineString3d(points), New Vector(1.0, 0, 0), DimSThk.Value * 0.55, True)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("SurfaceCoverBox2") = oTempGeometry

            End If

            ' This prism has no gate, so it is always built and always replaces
            ' SurfaceCoverPrism1, even when DimSThk is zero.
            oEqpGeomOrigin = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
            oEqpGeomDirection = New Vector(0, Math.PI, 0)
            'Compute the Geometry Matrix
            GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
            'Add the Surface Cover To Geometry Matrix
            GeometryPerpendicularToEdsszRhThruFeed = SurfaceCover * GeometryPerpendicularToEdsszRhThruFeed

            'Set the Active Matrix
            oHelper.SetActiveMatrix(New Matrix4X4())

            ' The trapezoid is 0.6 * DimSW by 0.75 * DimLen at one face and 0.5 * DimSW by 0.7 *
            ' DimLen at the other, 0.55 * DimSThk deep, the same depth as the strip. The extra
            ' constant matrix multiplied on the right has ones at entries 1, 6, 8 and 15, which
            ' cycles the three axes without translating.
            oTempGeometry = oHelper.CreateTrapezoid(Me.OccurrenceConnection, DimSW.Value * 0.6, DimLen.Value * 0.75, DimSW.Value * 0.5, DimLen.Value * 0.7, DimSThk.Value * 0.55, True)
            'Create the Rotation Matrix for the Trapezoid
            oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))


            'Set the output...
            Me.SimplePhysical.Outputs("SurfaceCoverPrism1") = oTempGeometry


            ' Opposite Y shift to SurfaceCover, -0.04683125 with the defaults. The second cover
            ' group uses this as its prefix.
            oEqpGeomOrigin = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover2 = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            ' The local origins and angles in this group match the first group exactly, so the
            ' second cover is a shifted copy, not a mirror image. Its strip therefore also lies at
            ' the -0.4 * DimSW side of its own centre.
            If DimSW.Value * 0.2 > 0 Then

                oEqpGeomOrigin = New Vector(-DimDep.Value - DimSThk.Value * 0.8, -DimSW.Value * 0.5, -DimLen.Value * 0.7 / 2)
                oEqpGeomDirection = New Vector(0, 0, Math.PI / 2)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the second Surface Cover To Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = SurfaceCover2 * GeometryPerpendicularToEdsszRhThruFeed

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())

                ' Define LineString Geometry - Arbitrary geometry with Origin at input point and Z upward
                Dim points As New Collection(Of Position)

                points.Add(New Position(0, 0, 0))
                points.Add(New Position(0, DimSThk.Value * (0.2), Math.Sin(Math.PI / 4) * (DimSThk.Value * (0.2))))
                points.Add(New Position(0, 0, (DimLen.Value * (0.7) / 2)))
                points.Add(New Position(0, 0, 0))

                ' Create the Projection
                oTempGeometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimSW.Value * (0.2), True)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("Extruded2Solid1") = oTempGeometry

            End If


            If DimSThk.Value * 0.25 > 0 Then

                oEqpGeomOrigin = New Vector(-DimDep.Value, 0, 0)
                oEqpGeomDirection = New Vector(0, Math.PI, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the second Surface Cover To Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = SurfaceCover2 * GeometryPerpendicularToEdsszRhThruFeed


                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())


                'Define LineString Geometry - Arbitrary geometry with Origin at input point and Z upward
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, (-DimSW.Value / 2), (-DimLen.Value / 2), False))
                points.Add(New Position(0, (DimSW.Value / 2), (-DimLen.Value / 2), False))
                points.Add(New Position(0, (DimSW.Value / 2), (DimLen.Value / 2), False))
                points.Add(New Position(0, (-DimSW.Value / 2), (DimLen.Value / 2), False))
                points.Add(New Position(0, (-DimSW.Value / 2), (-DimLen.Value / 2), False))

                'Create the Projection
                oTempGeometry = New Projection3d(New LineString3d(points), New Vector(1.0, 0, 0), DimSThk.Value * 0.25, True)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("SurfaceCover2Box1") = oTempGeometry

            End If

            If DimSThk.Value * 0.55 > 0 Then

                oEqpGeomOrigin = New Vector(-DimDep.Value - DimSThk.Value * 0.25, (DimSW.Value * 0.2 / 2 - DimSW.Value * 0.5), 0)
                oEqpGeomDirection = New Vector(0, Math.PI, 0)
                'Compute the Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
                'Add the second Surface Cover To Geometry Matrix
                GeometryPerpendicularToEdsszRhThruFeed = SurfaceCover2 * GeometryPerpendicularToEdsszRhThruFeed

                'Set the Active Matrix
                oHelper.SetActiveMatrix(New Matrix4X4())


                'Define LineString Geometry - Arbitrary geometry with Origin at input point and Z upward
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, (-(DimSW.Value * 0.2) / 2), (-(DimLen.Value * 0.7) / 2), False))
                points.Add(New Position(0, (DimSW.Value * 0.2 / 2), (-(DimLen.Value * 0.7) / 2), False))
                points.Add(New Position(0, (DimSW.Value * 0.2 / 2), (DimLen.Value * 0.7 / 2), False))
                points.Add(New Position(0, (-(DimSW.Value * 0.2) / 2), (DimLen.Value * 0.7 / 2), False))
                points.Add(New Position(0, (-(DimSW.Value * 0.2) / 2), (-(DimLen.Value * 0.7) / 2), False))

                'Create the Projection
                oTempGeometry = New Projection3d(New LineString3d(points), New Vector(1.0, 0, 0), DimSThk.Value * 0.55, True)
                oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed)

                'Set the output...
                Me.SimplePhysical.Outputs("SurfaceCover2Box2") = oTempGeometry

            End If

            ' Ungated like the first prism, so SurfaceCover2Prism1 is always present.
            oEqpGeomOrigin = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
            oEqpGeomDirection = New Vector(0, Math.PI, 0)
            'Compute the Geometry Matrix
            GeometryPerpendicularToEdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)
            'Add the second Surface Cover To Geometry Matrix
            GeometryPerpendicularToEdsszRhThruFeed = SurfaceCover2 * GeometryPerpendicularToEdsszRhThruFeed

            'Set the Active Matrix
            oHelper.SetActiveMatrix(New Matrix4X4())

            oTempGeometry = oHelper.CreateTrapezoid(Me.OccurrenceConnection, DimSW.Value * 0.6, DimLen.Value * 0.75, DimSW.Value * 0.5, DimLen.Value * 0.7, DimSThk.Value * 0.55, True)
            'Create the Rotation Matrix for the Trapezoid
            oTempGeometry.Transform(GeometryPerpendicularToEdsszRhThruFeed * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            'Set the output...
            Me.SimplePhysical.Outputs("SurfaceCover2Prism1") = oTempGeometry

            oEqpGeomOrigin = New Vector(0, 0, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            EdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover2 = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, 0, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            EdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover2 = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, 0, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            EdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover2 = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, 0, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            EdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover2 = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, 0, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            EdsszRhThruFeed = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

            oEqpGeomOrigin = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            oEqpGeomDirection = New Vector(0, 0, 0)
            'Compute the Geometry Matrix
            SurfaceCover2 = GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection)

        Catch ex As Exception
            ' Throw with no argument rethrows the same exception and keeps its stack trace.
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Evaluates the assembly.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' Runs after the symbol inputs are available. It handles the non-geometric outputs, each
        ' in the same pattern, and finally calls EvaluateWeightCG.
        Try

            ' Must come first, because CreateCablePort1/2 and EvaluateCablePort1/2 read
            ' _equipment.Part and _equipment.Matrix.
            _equipment = Occurrence

            ' Create/Update the DatumPoint1 Output
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' An output the user deleted is left alone. A missing one is created, and that
                ' creation already evaluates it. An existing one is re-evaluated only if the user
                ' has not taken control of its behaviour, which keeps user edits intact.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Tracks the user-control flag on every pass, so an output becomes independently
                ' deletable exactly when the user controls it.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Create/Update the CablePort1 Output
            If CablePort1.HasBeenDeletedByUser = False Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf IsBehaviorControlledByUser(CablePort1.Output) = False Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Create/Update the CablePort2 Output
            If CablePort2.HasBeenDeletedByUser = False Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf IsBehaviorControlledByUser(CablePort2.Output) = False Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Call common methods
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try

    End Sub

#Region "Port Helper Functions"

    ''' <summary>
    ''' Builds CablePort number 1 for the current equipment, then places it through
    ''' EvaluateCablePort1. Creation and later updates therefore share one placement rule.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' Create new port
        Dim Port As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort1.Output

        ' Evaluate the port
        Dim portObject As BusinessObject = Port
        EvaluateCablePort1(portObject)

        Return portObject
    End Function

    Private Sub EvaluateCablePort1(ByVal portObject As BusinessObject)
        ' Implicit narrowing from BusinessObject. Passing an object that is not a CablePort fails
        ' with an invalid-cast exception here.
        Dim Port As Ingr.SP3D.Equipment.Middle.CablePort = portObject
        Port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim oEqpGeomOrigin As Vector
        Dim oEqpGeomDirection As Vector
        ' Identical origin and angles to the HubCylinder1 placement in ConstructOutputs, so the
        ' port lands at the +Z end of the hub cylinder, 0.085328125 up and 0.01905 back with the
        ' defaults.
        oEqpGeomOrigin = New Vector(-DimHubDist.Value, 0, (DimLen.Value + 2 * DimHubH.Value) / 2)
        oEqpGeomDirection = New Vector(0, Math.PI / 2, 0)

        ' Get the equipment matrix
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection), Matrix4X4)

        ' Set output port location and orientation
        Port.Location = portMatrix.Origin
        ' The local placement is multiplied by the equipment matrix first, so the port follows the
        ' equipment wherever it is placed. Location is that product's origin, and the normal is
        ' its X axis.
        Port.NormalVector = portMatrix.XAxis
    End Sub

    Private Function CreateCablePort2() As BusinessObject
        ' Create new port
        Dim Port As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort2.Output

        ' Evaluate the port
        Dim portObject As BusinessObject = Port
        EvaluateCablePort2(portObject)

        Return portObject
    End Function

    Private Sub EvaluateCablePort2(ByVal portObject As BusinessObject)
        Dim Port As Ingr.SP3D.Equipment.Middle.CablePort = portObject
        Port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim oEqpGeomOrigin As Vector
        Dim oEqpGeomDirection As Vector
        'Create the 2nd Port Matrix
        oEqpGeomOrigin = New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        oEqpGeomDirection = New Vector(0, Math.PI / 2, 0)

        ' Get the equipment matrix
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oEqpGeomOrigin, oEqpGeomDirection), Matrix4X4)

        ' Set output port location and orientation
        Port.Location = portMatrix.Origin
        Port.NormalVector = portMatrix.XAxis
    End Sub
#End Region

#Region "Datum Point Helper Functions"

    ''' <summary>
    ''' Creates the datum shape named "DatumPoint1" at the equipment origin, then runs
    ''' EvaluateDatumPoint1 so creation and later updates place it the same way.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        ' Create new datum point relative to the Equipment coordinate system
        Dim GeometryOrigin As New Position(0.0, 0.0, 0.0)
        Dim GeometryShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), GeometryOrigin, False)

        ' Evaluate the datum point.
        Dim shapeObject As BusinessObject = GeometryShape
        EvaluateDatumPoint1(shapeObject)

        Return shapeObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal shapeObject As BusinessObject)
        Dim GeometryShape As GenericShape = shapeObject
        ' Datum point relative to parent.
        Dim ShapeOrigin As New Position(0.0, 0.0, 0.0)
        ' On every evaluation the point is placed back at the parent's origin. Its position never
        ' depends on the dimension inputs.
        SetChildPositonRelativeToParent(GeometryShape, ShapeOrigin)
    End Sub

#End Region

    ''' <summary>
    ''' Thin wrapper over Math.Atan. It returns radians in the open range (-π/2, π/2) and cannot
    ''' tell which quadrant the angle lies in.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function


    ''' <summary>
    ''' Plain holder that copies a PipePortDef's values into fields. Long and Double fields receive
    ''' the reference-data values as they stand.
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

        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' FlangeProjection and SeatingDepth take the definition's values only for termination
            ' class 5. For every other class they are forced to 0.0, while the combined source
            ' fields are still copied unchanged.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0.0
                Me.SeatingDepth = 0.0
            End If

            ' FlowDirection goes through CInt and is then widened to Long. A value outside the
            ' Integer range would overflow at this conversion.
            Me.FlowDirection = CInt(pipePortDef.FlowDirection)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal diameter is split into its numeric size and its unit text, so both
            ' fields are needed to interpret NPD.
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

#Region "ICustomWeightCG Members"

    ''' <summary>
    ''' Satisfies ICustomWeightCG. EvaluateAssembly calls it last, passing Occurrence.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region

End Class
