' Builds the 3D symbol for a box-shaped body with a cylinder at one end, two bolts, two mount
' plates and two stepped cover pieces, and also places one datum point and one cable port.
' ConstructOutputs reads the dimension inputs and builds each solid in local coordinates, either
' by extruding a closed rectangle or by asking SymbolGeometryHelper for a cylinder or trapezoid.
' It positions each solid with a matrix from GetTransformationMatrix and stores it under a fixed
' key in the physical aspect. EvaluateAssembly runs separately: it caches the occurrence as
' Equipment, then creates or re-places the datum and the cable port unless the user deleted them
' or took control of them. The port reuses the matrix helper and the hub cylinder's X offset,
' -DimHubDist, and is then carried into the equipment's frame.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' Several physical outputs are added only when their dimension test passes, so the set of named
''' outputs varies with the inputs.
''' </summary>
<CacheOption(CacheOptionType.NonCached), VariableOutputs(), SymbolVersion("1.0.0.0")> Public Class EDSMSDeadEndTwoG

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Assigned at the start of EvaluateAssembly and read by CreateCablePort1 and
    ''' EvaluateCablePort1, so those two may only run after that assignment; ConstructOutputs does
    ''' not use it.
    ''' </summary>
    Private _equipment As Equipment

#Region "Inputs definition"
    ''' <summary>
    ''' Each input attribute gives the input's position, name, description and default value;
    ''' ConstructOutputs and EvaluateCablePort1 read the doubles through .Value as lengths.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> Public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.01905)> Public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.022225)> Public DimHubDist As InputDouble
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0508)> Public DimSThk As InputDouble
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)> Public DimWid As InputDouble
#End Region

#Region "Outputs definition"
    ''' <summary>
    ''' The datum's custom properties are always driven by the assembly, while the port's
    ''' orientation properties are driven only until the user overrides them.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.AlwaysDrivenByAssembly)> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.AssemblyDrivesCustomPropertyUnlessOverridden)> Public CablePort1 As AssemblyOutput
#End Region

#Region "Aspect definitions"
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition
#End Region

    ''' <summary>
    ''' Turns a translation and three angles in radians into a 4x4 placement matrix. Half-angle
    ''' sines and cosines form four quaternion-style components, and elements 0-2, 4-6 and 8-10
    ''' receive the resulting rotation. Elements 12-14 hold the translation and element 15 is 1.
    ''' Example: for angles (0, pi, 0), x is 1 and w, y and z are 0, so elements 0, 5 and 10 become
    ''' -1, 1 and -1. That is a half turn about Y, mapping X to -X and Z to -Z.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object

        Dim sinY As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cosY As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sinZ As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cosZ As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sinX As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cosX As Double = System.Math.Cos(eulerAngles.X / 2)

        Dim cosYCosZ As Double = cosY * cosZ
        Dim sinYSinZ As Double = sinY * sinZ

        ' With all angles zero every sine is 0 and both cosine products are 1, so z is 1, w, x and
        ' y are 0, and the rotation block is the identity.
        Dim w As Double = sinX * cosYCosZ - cosX * sinYSinZ
        Dim x As Double = cosX * sinY * cosZ + sinX * cosY * sinZ
        Dim y As Double = cosX * cosY * sinZ - sinX * sinY * cosZ
        Dim z As Double = cosX * cosYCosZ + sinX * sinYSinZ

        Dim transform As New Matrix4X4
        ' Worked case for angles (0, pi/2, 0): x and z are sqrt(2)/2 while w and y are 0. Elements
        ' 0-2 then become (0, 0, -1), 4-6 become (0, 1, 0) and 8-10 become (1, 0, 0), a quarter
        ' turn about Y.
        transform.SetIndexValue(0, z * z + w * w - x * x - y * y)
        transform.SetIndexValue(1, 2 * w * x + 2 * z * y)
        transform.SetIndexValue(2, 2 * w * y - 2 * z * x)
        transform.SetIndexValue(3, 0)
        transform.SetIndexValue(4, 2 * w * x - 2 * z * y)
        transform.SetIndexValue(5, z * z - w * w + x * x - y * y)
        transform.SetIndexValue(6, 2 * x * y + 2 * z * w)
        transform.SetIndexValue(7, 0)
        transform.SetIndexValue(8, 2 * w * y + 2 * z * x)
        transform.SetIndexValue(9, 2 * x * y - 2 * z * w)
        transform.SetIndexValue(10, z * z - w * w - x * x + y * y)
        transform.SetIndexValue(11, 0)
        transform.SetIndexValue(12, translation.X)
        transform.SetIndexValue(13, translation.Y)
        transform.SetIndexValue(14, translation.Z)
        transform.SetIndexValue(15, 1)

        Return transform

    End Function

#Region "ConstructOutputs"
    ''' <summary>
    ''' Every guarded block skips a solid whose extrusion length or cylinder length would not be
    ''' positive. Before each primitive the helper's active matrix is reset to a new Matrix4X4, and
    ''' placement then comes from the explicit Transform call.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim symbolGeometryHelper As New SymbolGeometryHelper
            Dim translation As Vector
            Dim rotation As Vector
            Dim geometry As Geometry3d
            Dim transform As New Matrix4X4
            Dim transform2 As New Matrix4X4
            Dim transform3 As New Matrix4X4
            Dim transform4 As New Matrix4X4

#Region "Add front in enclosure"
            ' The expression simplifies to DimInDep, so the front box exists only when the inside
            ' depth is positive, and DimInDep is also its extrusion length. With the defaults,
            ' DimDep - DimInDep is 0.009525, so after the half turn the box spans X from
            ' -0.0777875 to -0.009525. Its back face therefore sits at -DimDep.
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                translation = New Vector(-(DimDep.Value - DimInDep.Value), 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                transform = GetTransformationMatrix(translation, rotation)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The five points trace a DimWid by DimLen rectangle in the X=0 plane centred on
                ' the origin, and the last point repeats the first to close the outline before
                ' extrusion along +X.
                Dim LinePoints1 As New System.Collections.ObjectModel.Collection(Of Position)
                LinePoints1.Add(New Position(0.0, -DimWid.Value / 2.0, -DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, DimWid.Value / 2.0, -DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, DimWid.Value / 2.0, DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, -DimWid.Value / 2.0, DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, -DimWid.Value / 2.0, -DimLen.Value / 2.0))
                geometry = New Projection3d(New LineString3d(LinePoints1), New Vector(1.0, 0.0, 0.0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                geometry.Transform(transform)
                SimplePhysical.Outputs("BodyBox1") = geometry
            End If
#End Region

#Region "Pipe hub on end of enclosure"
            ' The guard tests the cylinder length, DimLen + DimHubH. The radius is 1.25 times half
            ' the hub diameter, 0.01190625 with the defaults, and the base point is X =
            ' -DimHubDist on the body's +Z end face at Z = DimLen/2.
            If DimLen.Value + DimHubH.Value > 0 Then
                translation = New Vector(-DimHubDist.Value, 0.0, DimLen.Value / 2.0)
                rotation = New Vector(0.0, Math.PI / 2.0, 0.0)
                transform = GetTransformationMatrix(translation, rotation)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimHubD.Value * 1.25 / 2.0, DimLen.Value + DimHubH.Value)
                geometry.Transform(transform)
                SimplePhysical.Outputs("HubCylinder1") = geometry
            End If
#End Region

            ' Zero translation and zero angles make transform2 the identity, so each later product
            ' transform2 * transform leaves transform unchanged.
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            transform2 = GetTransformationMatrix(translation, rotation)

#Region "Bolts for mounting"
            ' Both bolts are cylinders of radius DimBoltDia/2 and length DimMThk, placed
            ' diagonally opposite at (0, DimBoltH, DimBoltV/2) and (0, -DimBoltH, -DimBoltV/2).
            ' With the defaults that is Y = ±0.0333375 and Z = ±0.0746125, and a zero mount
            ' thickness skips both bolts.
            If DimMThk.Value > 0 Then
                translation = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = transform2 * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                geometry.Transform(transform)
                SimplePhysical.Outputs("Bolt1") = geometry
            End If

            If DimMThk.Value > 0 Then
                translation = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                rotation = New Vector(0, Math.PI, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = transform2 * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                geometry.Transform(transform)
                SimplePhysical.Outputs("Bolt2") = geometry
            End If

#End Region

#Region "Mount"
            ' Testing DimHubH * 1.25 > 0 is the same as testing DimHubH > 0. The profile is
            ' DimSW/4 wide in Y and DimMThk tall in Z and is extruded 1.25 * DimHubH. It is then
            ' moved to Y = 3 * DimSW / 8 (0.0333375 with the defaults) and to Z = DimLen/2 +
            ' DimHubH, which is DimHubH beyond the body's +Z end.
            If DimHubH.Value * 1.25 > 0 Then
                translation = New Vector(-DimMThk.Value / 2, -DimSW.Value / 8 + DimSW.Value * 0.5, DimLen.Value / 2 + DimHubH.Value)
                rotation = New Vector(0, Math.PI / 2, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = transform2 * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim LinePoints1 As New System.Collections.ObjectModel.Collection(Of Position)
                LinePoints1.Add(New Position(0.0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value / 4 / 2, -DimMThk.Value / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value / 4 / 2, DimMThk.Value / 2.0))
                LinePoints1.Add(New Position(0.0, -(DimSW.Value / 4) / 2, DimMThk.Value / 2.0))
                LinePoints1.Add(New Position(0.0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2.0))
                geometry = New Projection3d(New LineString3d(LinePoints1), New Vector(1.0, 0.0, 0.0), DimHubH.Value * 1.25, True)
                geometry.Transform(transform)
                SimplePhysical.Outputs("MountBox1") = geometry
            End If

            ' The second mount sits on the -Z side and is turned the opposite way, at Z =
            ' -DimLen/2 - DimHubH, the same Z that EvaluateCablePort1 gives the port. With the
            ' defaults its width, (DimSW + 1.5 * DimHubD) / 2, is 0.0587375, and its centre Y,
            ' -(DimSW - 1.5 * DimHubD) / 4, is -0.01508125.
            If DimHubH.Value > 0 Then
                translation = New Vector(-DimMThk.Value / 2, -(DimSW.Value - DimHubD.Value * 1.5) / 4, -DimLen.Value / 2 - (DimHubH.Value))
                rotation = New Vector(0, -Math.PI / 2, 0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = transform2 * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim LinePoints1 As New System.Collections.ObjectModel.Collection(Of Position)
                LinePoints1.Add(New Position(0.0, -((DimSW.Value + DimHubD.Value * 1.5) / 2) / 2, -DimMThk.Value / 2))
                LinePoints1.Add(New Position(0.0, (DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, -DimMThk.Value / 2))
                LinePoints1.Add(New Position(0.0, (DimSW.Value + DimHubD.Value * 1.5) / 2 / 2, DimMThk.Value / 2))
                LinePoints1.Add(New Position(0.0, -((DimSW.Value + DimHubD.Value * 1.5) / 2) / 2, DimMThk.Value / 2))
                LinePoints1.Add(New Position(0.0, -((DimSW.Value + DimHubD.Value * 1.5) / 2) / 2, -DimMThk.Value / 2))
                geometry = New Projection3d(New LineString3d(LinePoints1), New Vector(1.0, 0.0, 0.0), DimHubH.Value, True)
                geometry.Transform(transform)
                SimplePhysical.Outputs("MountBox2") = geometry
            End If
#End Region

#Region "Surce cover"
            ' Shifts the first cover by DimWid/2 - DimSW/2 in Y so its +Y edge lines up with the
            ' body's +Y side. With the defaults the offset is 0.04683125, and the DimSW-wide cover
            ' spans Y from 0.00238125 to 0.09128125, which equals DimWid/2.
            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform3 = GetTransformationMatrix(translation, rotation)

            ' The half turn about Y leaves Y unchanged, so combining it with transform3 only adds
            ' the side offset. With the defaults this 0.25 * DimSThk plate runs from X = -DimDep
            ' back to -0.0904875.
            If DimSThk.Value * 0.25 > 0 Then
                translation = New Vector(-DimDep.Value, 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = transform3 * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim LinePoints1 As New System.Collections.ObjectModel.Collection(Of Position)
                LinePoints1.Add(New Position(0.0, -DimSW.Value / 2, -DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value / 2, -DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value / 2, DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, -DimSW.Value / 2, DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, -DimSW.Value / 2, -DimLen.Value / 2.0))
                geometry = New Projection3d(New LineString3d(LinePoints1), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                geometry.Transform(transform)
                SimplePhysical.Outputs("SurfaceCoverBox1") = geometry
            End If

            ' This block measures 0.6 * DimSW by 0.1 * DimLen and is 0.1 * DimSThk thick. It
            ' starts at -DimDep - 0.9 * DimSThk, so its outer face lies at -DimDep - DimSThk,
            ' which is -0.1285875 with the defaults.
            If DimSThk.Value * 0.1 > 0 Then
                translation = New Vector(-DimDep.Value - (DimSThk.Value * 0.9), 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = transform3 * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim LinePoints1 As New System.Collections.ObjectModel.Collection(Of Position)
                LinePoints1.Add(New Position(0.0, -(DimSW.Value * 0.6) / 2, -(DimLen.Value * 0.1) / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value * 0.6 / 2, -(DimLen.Value * 0.1) / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value * 0.6 / 2, DimLen.Value * 0.1 / 2.0))
                LinePoints1.Add(New Position(0.0, -(DimSW.Value * 0.6) / 2, DimLen.Value * 0.1 / 2.0))
                LinePoints1.Add(New Position(0.0, -(DimSW.Value * 0.6) / 2, -(DimLen.Value * 0.1) / 2.0))
                geometry = New Projection3d(New LineString3d(LinePoints1), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.1, True)
                geometry.Transform(transform)
                SimplePhysical.Outputs("SurfaceCoverBox2") = geometry
            End If

            Dim Cylinder1 As Boolean = True
            ' The prism starts at -DimDep - 0.25 * DimSThk, the outer face of the first plate. Its
            ' height of 0.65 * DimSThk plus that 0.25 gives the 0.9 at which the small block
            ' starts. It has no guard, so it is added for every input set.
            translation = New Vector(-DimDep.Value - (DimSThk.Value * 0.25), 0.0, 0.0)
            rotation = New Vector(0.0, Math.PI, 0.0)
            transform = GetTransformationMatrix(translation, rotation)
            transform = transform3 * transform
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            geometry = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimSW.Value * 0.7, DimLen.Value * 0.7, DimSW.Value * 0.7, DimLen.Value * 0.4, DimSThk.Value * 0.65, True)
            ' The extra matrix has (0,1,0), (0,0,1) and (1,0,0) in the slots
            ' GetTransformationMatrix fills with the rotation, a cyclic swap of axes that
            ' reorients the helper's trapezoid within the product with transform.
            geometry.Transform(transform * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("SurfaceCoverPrism1") = geometry
#End Region

#Region "Surce cover2"

            ' The second cover uses the negated offset, DimSW/2 - DimWid/2 (-0.04683125 with the
            ' defaults), so its -Y edge lines up with the body's -Y side. Its three pieces repeat
            ' the first cover's sizes and X offsets under SurfaceCover2 keys.
            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform4 = GetTransformationMatrix(translation, rotation)


            If DimSThk.Value * 0.25 > 0 Then
                translation = New Vector(-DimDep.Value, 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = transform4 * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim LinePoints1 As New System.Collections.ObjectModel.Collection(Of Position)
                LinePoints1.Add(New Position(0.0, -DimSW.Value / 2, -DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value / 2, -DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value / 2, DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, -DimSW.Value / 2, DimLen.Value / 2.0))
                LinePoints1.Add(New Position(0.0, -DimSW.Value / 2, -DimLen.Value / 2.0))
                geometry = New Projection3d(New LineString3d(LinePoints1), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.25, True)
                geometry.Transform(transform)
                SimplePhysical.Outputs("SurfaceCover2Box1") = geometry
            End If

            If DimSThk.Value * 0.1 > 0 Then
                translation = New Vector(-DimDep.Value - (DimSThk.Value * 0.9), 0.0, 0.0)
                rotation = New Vector(0.0, Math.PI, 0.0)
                transform = GetTransformationMatrix(translation, rotation)
                transform = transform4 * transform
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim LinePoints1 As New System.Collections.ObjectModel.Collection(Of Position)
                LinePoints1.Add(New Position(0.0, -(DimSW.Value * 0.6) / 2, -(DimLen.Value * 0.1) / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value * 0.6 / 2, -(DimLen.Value * 0.1) / 2.0))
                LinePoints1.Add(New Position(0.0, DimSW.Value * 0.6 / 2, DimLen.Value * 0.1 / 2.0))
                LinePoints1.Add(New Position(0.0, -(DimSW.Value * 0.6) / 2, DimLen.Value * 0.1 / 2.0))
                LinePoints1.Add(New Position(0.0, -(DimSW.Value * 0.6) / 2, -(DimLen.Value * 0.1) / 2.0))
                geometry = New Projection3d(New LineString3d(LinePoints1), New Vector(1.0, 0.0, 0.0), DimSThk.Value * 0.1, True)
                geometry.Transform(transform)
                SimplePhysical.Outputs("SurfaceCover2Box2") = geometry
            End If

            Dim Cylinder2 As Boolean = True
            translation = New Vector(-DimDep.Value - (DimSThk.Value * 0.25), 0.0, 0.0)
            rotation = New Vector(0.0, Math.PI, 0.0)
            transform = GetTransformationMatrix(translation, rotation)
            transform = transform4 * transform
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            geometry = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimSW.Value * 0.7, DimLen.Value * 0.7, DimSW.Value * 0.7, DimLen.Value * 0.4, DimSThk.Value * 0.65, True)
            geometry.Transform(transform * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("SurfaceCover2Prism1") = geometry
#End Region

#Region "Ports"


            translation = New Vector(0, 0.0, 0)
            rotation = New Vector(0, 0.0, 0.0)
            transform2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform4 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0.0, 0)
            rotation = New Vector(0, 0.0, 0.0)
            transform2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform4 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0.0, 0)
            rotation = New Vector(0, 0.0, 0.0)
            transform2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform4 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0.0, 0)
            rotation = New Vector(0, 0.0, 0.0)
            transform2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform4 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0.0, 0)
            rotation = New Vector(0, 0.0, 0.0)
            transform2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform4 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0.0, 0)
            rotation = New Vector(0, 0.0, 0.0)
            transform2 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
            rotation = New Vector(0, 0, 0)
            transform4 = GetTransformationMatrix(translation, rotation)

#End Region

        Catch ex As Exception
            ' A bare Throw passes the caught exception on with its original stack trace.
            Throw
        End Try
    End Sub
#End Region


#Region "EvaluateAssembly"
    ''' <summary>
    ''' Each managed output follows one rule. Nothing happens once the user has deleted it, and a
    ''' missing output is created. An existing output is re-placed only while the assembly still
    ''' controls it, and it may be deleted on its own only when the user controls it.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            _equipment = CType(Occurrence, Equipment)

#Region "DatumPoint1 Management"
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' Output is new, hasn't been created yet
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    ' Take ownership
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If

                ' Set after creation or update, so a newly created output gets the flag from its
                ' new object.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
#End Region

#Region "CablePort1 Management"
            ' Creation already places the port through EvaluateCablePort1, so the ElseIf branch
            ' matters only for ports that already exist.
            If Not CablePort1.HasBeenDeletedByUser Then
                ' Output is new, hasn't been created yet
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    ' Take ownership
                    EvaluateCablePort1(CablePort1.Output)
                End If

                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
#End Region

            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "Outputs Creation/Evaluation methods"

    ''' <summary>
    ''' Creates port 1 for the equipment's part, with the equipment as its ISystem parent, and
    ''' places it before returning, so callers always receive a positioned port.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 1, CType(_equipment, ISystem), False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim portObject As BusinessObject = CType(port, BusinessObject)
        EvaluateCablePort1(portObject)
        Return portObject
    End Function

    ''' <summary>
    ''' Sets the port to user-reference placement and builds a local frame at (-DimHubDist, 0,
    ''' -(DimLen + 2 * DimHubH) / 2), which is (-0.022225, 0, -0.085328125) with the defaults,
    ''' turned a quarter about Y. Multiplying by the equipment matrix makes the port follow the
    ''' equipment; the frame's origin becomes the location and its X axis the normal.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal outputObject As BusinessObject)
        Dim port As CablePort = CType(outputObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.FromUserReference

        Dim translation As New Vector(-DimHubDist.Value, 0.0, -(DimLen.Value + 2 * DimHubH.Value) / 2.0)
        Dim rotation As New Vector(0, Math.PI / 2, 0)
        Dim localTransformation As Matrix4X4 = GetTransformationMatrix(translation, rotation)

        Dim globalMatrix As Matrix4X4 = (_equipment.Matrix) * localTransformation

        port.Location = globalMatrix.Origin
        port.NormalVector = globalMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates a direction-less datum named DatumPoint1 in the reference-geometry aspect at the
    ''' local origin and places it through EvaluateDatumPoint1 before returning it.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim origin As New Position(0, 0, 0)
        Dim datum As GenericShape = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.NoDirection, origin, False)
        Dim datumObject As BusinessObject = CType(datum, BusinessObject)
        EvaluateDatumPoint1(datumObject)
        Return datumObject
    End Function

    ''' <summary>
    ''' Pins the datum at (0, 0, 0) relative to its parent, both on creation and on each evaluation
    ''' while the assembly controls it.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal outputObject As BusinessObject)

        Dim datum As GenericShape = CType(outputObject, GenericShape)
        Dim translation As New Position(0, 0, 0)
        SetChildPositonRelativeToParent(datum, translation)
    End Sub

    ''' <summary>
    ''' Holds a flat copy of a pipe port definition's values. The constructor copies each field
    ''' directly, except that FlowDirection goes through CInt and NPD is split into size and unit
    ''' string. FlangeProjection and SeatingDepth take the socket offset and seating depth only when
    ''' TerminationClass is 5, and are 0 otherwise.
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
            If pipePortDef.TerminationClass = 5 Then 'SocketWeld
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                Me.SeatingDepth = 0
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
#End Region


#Region "Interface Functions"
    ''' <summary>
    ''' Implements ICustomWeightCG with an empty body, so the call at the end of EvaluateAssembly
    ''' sets nothing in this class.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

    ''' <summary>
    ''' Wraps Math.Atan, returning an angle in radians between -pi/2 and pi/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region

End Class
