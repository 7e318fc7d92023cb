' Builds the 3D model of a small piece of equipment from thirteen length inputs: a body box, a hub
' cylinder, two bolt cylinders, two mounting pads, two cover slabs and a trapezoid, all added to
' the physical aspect, plus a datum point and a cable port as assembly outputs. The framework
' drives two entry points: ConstructOutputs builds the physical geometry, and EvaluateAssembly
' creates or re-places the datum point and cable port. GetTransformationMatrix turns a translation
' and three Euler angles into the placement matrix that every shape and the cable port use.
' EvaluateAssembly must set _equipment before the cable-port methods run, because they read the
' equipment's part number and matrix from it.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

<VariableOutputs(), CacheOption(CacheOptionType.Cached), SymbolVersion("1.0.0.0")>
Public Class EDSMSDeadEndSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    ''' <summary>
    ''' Assigned at the start of EvaluateAssembly and read by CreateCablePort1 and
    ''' EvaluateCablePort1, so those two may only run after that assignment.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Index 1 is the catalog part. The thirteen InputDouble fields take indexes 2 to 14, each with
    ''' a name, a description and a default value, and ConstructOutputs uses all of them.
    ''' DimHubDist, DimLen and DimHubH also place the cable port.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)>
    Public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.01905)>
    Public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.022225)>
    Public DimHubDist As InputDouble
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)>
    Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)>
    Public DimLen As InputDouble
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)>
    Public DimMThk As InputDouble
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0508)>
    Public DimSThk As InputDouble
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)>
    Public DimWid As InputDouble

    ''' <summary>
    ''' Both assembly outputs are created or re-evaluated in EvaluateAssembly, not in
    ''' ConstructOutputs. The attribute on CablePort1 hides its nozzle-orientation property.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagementAttribute("IJUADATUMSHAPE")>
    Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CustomPropertyStatus.Hidden)>
    Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' ConstructOutputs stores each solid in this aspect under a fixed key such as "BodyBox1" or
    ''' "Bolt2".
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.Simple)>
    Public SimplePhysical As AspectDefinition

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Converts Euler angles in radians (X, then Y, then Z) into a unit quaternion from half-angle
    ''' sines and cosines, then expands that quaternion into a 4x4 rotation with the translation
    ''' appended. The function has no As clause, so it returns Object, and callers convert the
    ''' result to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim S2 As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim C2 As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim S3 As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim C3 As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim S1 As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim C1 As Double = System.Math.Cos(eulerAngles.X / 2)

        Dim CoSP As Double = C2 * C3
        Dim SiSP As Double = S2 * S3
        ' X_1, Y_1, Z_1 and W are the quaternion components. With all angles zero, S1 = S2 = S3 =
        ' 0 and C1 = C2 = C3 = 1, so W = 1 and the rest are 0, which yields the identity rotation.
        Dim X_1 As Double = (S1 * CoSP) - (C1 * SiSP)
        Dim Y_1 As Double = (C1 * S2 * C3) + (S1 * C2 * S3)
        Dim Z_1 As Double = (C1 * C2 * S3) - (S1 * S2 * C3)
        Dim W As Double = (C1 * CoSP) + (S1 * SiSP)

        Dim tempMat As New Matrix4X4()
        ' Indexes 0–2, 4–6 and 8–10 hold the three rotation rows, and 3, 7 and 11 stay zero. For a
        ' Y angle of π/2, W = Y_1 = √½ and X_1 = Z_1 = 0, so indexes 0–2 become (0, 0, −1). For a
        ' Y angle of π, W = 0 and Y_1 = 1, so the diagonal becomes (−1, 1, −1), a half turn about
        ' Y.
        tempMat.SetIndexValue(0, W * W + X_1 * X_1 - Y_1 * Y_1 - Z_1 * Z_1)
        tempMat.SetIndexValue(1, 2 * X_1 * Y_1 + 2 * W * Z_1)
        tempMat.SetIndexValue(2, 2 * X_1 * Z_1 - 2 * W * Y_1)
        tempMat.SetIndexValue(3, 0)
        tempMat.SetIndexValue(4, 2 * X_1 * Y_1 - 2 * W * Z_1)
        tempMat.SetIndexValue(5, W * W - X_1 * X_1 + Y_1 * Y_1 - Z_1 * Z_1)
        tempMat.SetIndexValue(6, 2 * Y_1 * Z_1 + 2 * W * X_1)
        tempMat.SetIndexValue(7, 0)
        tempMat.SetIndexValue(8, 2 * X_1 * Z_1 + 2 * W * Y_1)
        tempMat.SetIndexValue(9, 2 * Y_1 * Z_1 - 2 * W * X_1)
        tempMat.SetIndexValue(10, W * W - X_1 * X_1 - Y_1 * Y_1 + Z_1 * Z_1)
        tempMat.SetIndexValue(11, 0)

        ' Indexes 12–14 carry the translation and index 15 is 1, so points pick up the offset
        ' after they are rotated.
        tempMat.SetIndexValue(12, translation.X)
        tempMat.SetIndexValue(13, translation.Y)
        tempMat.SetIndexValue(14, translation.Z)
        tempMat.SetIndexValue(15, 1)

        Return tempMat
    End Function

    Protected Overrides Sub ConstructOutputs()
        Try

            Dim geom3d As Geometry3d
            Dim objGeomHelper As New SymbolGeometryHelper

            Dim tempVect As Vector
            Dim tempVect_2 As Vector
            Dim tempMat As New Matrix4X4()
            Dim tempMat_4 As New Matrix4X4()
            Dim tempMat_3 As New Matrix4X4()

            'BOX1
            'code box1
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then

                ' The guard simplifies to DimInDep > 0, and the extrusion length is also DimInDep.
                ' The rectangle in the YZ plane is extruded along +X, turned by π about Y so that
                ' it runs toward −X, and then shifted by −(DimDep − DimInDep). With the defaults,
                ' the box spans x = −0.009525 to −0.0777875, so its far face sits at −DimDep.
                tempVect = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                tempVect_2 = New Vector(0, System.Math.PI, 0)

                tempMat = GetTransformationMatrix(tempVect, tempVect_2)

                ' The active matrix is reset to identity before each shape is created. Every shape
                ' is therefore built at the origin and placed only by its own explicit Transform,
                ' so no placement carries over from the previous shape.
                objGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' The fifth point repeats the first, which closes the outline so the projection
                ' forms a solid box. The rectangle measures DimWid across Y and DimLen along Z.
                Dim rectangle_Point_Collections_1 As New System.Collections.ObjectModel.Collection(Of Position)
                rectangle_Point_Collections_1.Add(New Position(0, -DimWid.Value * 0.5, -DimLen.Value * 0.5, False))
                rectangle_Point_Collections_1.Add(New Position(0, DimWid.Value * 0.5, -DimLen.Value * 0.5, False))
                rectangle_Point_Collections_1.Add(New Position(0, DimWid.Value * 0.5, DimLen.Value * 0.5, False))
                rectangle_Point_Collections_1.Add(New Position(0, -DimWid.Value * 0.5, DimLen.Value * 0.5, False))
                rectangle_Point_Collections_1.Add(New Position(0, -DimWid.Value * 0.5, -DimLen.Value * 0.5, False))
                geom3d = New Projection3d(New LineString3d(rectangle_Point_Collections_1),
                                              New Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                geom3d.Transform(tempMat)
                'endcode
                SimplePhysical.Outputs("BodyBox1") = geom3d
            End If
            'BOX2
            'code box2
            If DimLen.Value + DimHubH.Value > 0 Then

                ' The hub cylinder has radius 1.25 × DimHubD / 2 and length DimLen + DimHubH. It
                ' is offset by −DimHubDist in X, starts at z = DimLen/2, and is turned π/2 about Y
                ' so that its axis lies along the Z line.
                tempVect = New Vector(-DimHubDist.Value, 0, DimLen.Value * 0.5)
                tempVect_2 = New Vector(0, System.Math.PI / 2, 0)

                tempMat = GetTransformationMatrix(tempVect, tempVect_2)

                objGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                geom3d = objGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimHubD.Value * 1.25 / 2, DimLen.Value + DimHubH.Value)
                geom3d.Transform(tempMat)
                'endcode
                SimplePhysical.Outputs("HubCylinder1") = geom3d
            End If
            ' Zero translation and zero angles give an identity matrix. Multiplying by tempMat_4
            ' therefore leaves each bolt and pad placement unchanged.
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_4 = GetTransformationMatrix(tempVect, tempVect_2)
            'CYL1
            'code cyl 1
            If DimMThk.Value > 0 Then

                ' The two bolts sit at diagonally opposite corners: this one at (DimBoltH,
                ' DimBoltV/2) in Y and Z, and the back bolt at (−DimBoltH, −DimBoltV/2). Both use
                ' radius DimBoltDia/2 and length DimMThk, and both appear only when DimMThk > 0.
                tempVect = New Vector(0, DimBoltH.Value, DimBoltV.Value * 0.5)
                tempVect_2 = New Vector(0, System.Math.PI, 0)

                tempMat = GetTransformationMatrix(tempVect, tempVect_2)
                tempMat = tempMat_4 * tempMat


                objGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                geom3d = objGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value * 0.5, DimMThk.Value)
                geom3d.Transform(tempMat)
                'endcode
                SimplePhysical.Outputs("Bolt1") = geom3d
            End If
            'BACK BOLT
            'code back bolt
            If DimMThk.Value > 0 Then

                ' The same cylinder as Bolt1 with both offsets negated. With the defaults this is
                ' y = −0.0333375, z = −0.0746125.
                tempVect = New Vector(0, -DimBoltH.Value, -DimBoltV.Value * 0.5)
                tempVect_2 = New Vector(0, System.Math.PI, 0)

                tempMat = GetTransformationMatrix(tempVect, tempVect_2)
                tempMat = tempMat_4 * tempMat


                objGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                geom3d = objGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value * 0.5, DimMThk.Value)
                geom3d.Transform(tempMat)
                'endcode
                SimplePhysical.Outputs("Bolt2") = geom3d
            End If
            'MOUNT BOX1
            'code pad 1
            If DimHubH.Value * 1.25 > 0 Then

                ' The pad's cross-section is 0.25 × DimSW wide by DimMThk high, and its extrusion
                ' is 1.25 × DimHubH long; the guard amounts to DimHubH > 0. The Y offset −0.125·SW
                ' + 0.5·SW equals 0.375·SW, which is 0.0333375 for the default 0.0889. The pad
                ' sits at z = DimLen/2 + DimHubH.
                tempVect = New Vector(-DimMThk.Value * 0.5, -DimSW.Value * 0.125 + DimSW.Value * 0.5, DimLen.Value * 0.5 + DimHubH.Value)
                tempVect_2 = New Vector(0, System.Math.PI / 2, 0)

                tempMat = GetTransformationMatrix(tempVect, tempVect_2)
                tempMat = tempMat_4 * tempMat

                objGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim rectangle_Point_Collections_2 As New System.Collections.ObjectModel.Collection(Of Position)
                rectangle_Point_Collections_2.Add(New Position(0, -(DimSW.Value * 0.25) * 0.5, -DimMThk.Value * 0.5, False))
                rectangle_Point_Collections_2.Add(New Position(0, DimSW.Value * 0.25 * 0.5, -DimMThk.Value * 0.5, False))
                rectangle_Point_Collections_2.Add(New Position(0, DimSW.Value * 0.25 * 0.5, DimMThk.Value * 0.5, False))
                rectangle_Point_Collections_2.Add(New Position(0, -(DimSW.Value * 0.25) * 0.5, DimMThk.Value * 0.5, False))
                rectangle_Point_Collections_2.Add(New Position(0, -(DimSW.Value * 0.25) * 0.5, -DimMThk.Value * 0.5, False))
                geom3d = New Projection3d(New LineString3d(rectangle_Point_Collections_2),
                                              New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                geom3d.Transform(tempMat)
                'endcode
                SimplePhysical.Outputs("MountBox1") = geom3d
            End If
            'MOUNT BOX2
            'code pad 2
            If DimHubH.Value > 0 Then

                ' The second pad is (DimSW + 1.5·DimHubD)/2 wide and sits at z = −DimLen/2 −
                ' DimHubH. With the defaults, 1.5·DimHubD = 0.028575, so the width is 0.0587375
                ' and the Y offset is −(0.0889 − 0.028575)/4 = −0.01508125.
                tempVect = New Vector(-DimMThk.Value * 0.5, -(DimSW.Value - DimHubD.Value * 1.5) * 0.25, -DimLen.Value * 0.5 - DimHubH.Value)
                ' The Y angle is −π/2 here and +π/2 for MountBox1, so the two pads extrude in
                ' opposite directions along Z.
                tempVect_2 = New Vector(0, -System.Math.PI / 2, 0)

                tempMat = GetTransformationMatrix(tempVect, tempVect_2)
                tempMat = tempMat_4 * tempMat

                objGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim rectangle_Point_Collections_3 As New System.Collections.ObjectModel.Collection(Of Position)
                rectangle_Point_Collections_3.Add(New Position(0, -((DimSW.Value + DimHubD.Value * 1.5) * 0.5) * 0.5, -DimMThk.Value * 0.5, False))
                rectangle_Point_Collections_3.Add(New Position(0, (DimSW.Value + DimHubD.Value * 1.5) * 0.5 * 0.5, -DimMThk.Value * 0.5, False))
                rectangle_Point_Collections_3.Add(New Position(0, (DimSW.Value + DimHubD.Value * 1.5) * 0.5 * 0.5, DimMThk.Value * 0.5, False))
                rectangle_Point_Collections_3.Add(New Position(0, -((DimSW.Value + DimHubD.Value * 1.5) * 0.5) * 0.5, DimMThk.Value * 0.5, False))
                rectangle_Point_Collections_3.Add(New Position(0, -((DimSW.Value + DimHubD.Value * 1.5) * 0.5) * 0.5, -DimMThk.Value * 0.5, False))
                geom3d = New Projection3d(New LineString3d(rectangle_Point_Collections_3),
                                              New Vector(1, 0, 0), DimHubH.Value, True)
                geom3d.Transform(tempMat)
                'endcode
                SimplePhysical.Outputs("MountBox2") = geom3d
            End If
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            ' tempMat_3 is another identity matrix, used as the prefix for the cover shapes below.
            tempMat_3 = GetTransformationMatrix(tempVect, tempVect_2)


            'BOX3
            'code box3
            If DimSThk.Value * 0.25 > 0 Then

                ' The cover is stacked outward from x = −DimDep. This slab covers the first
                ' 0.25·DimSThk, the trapezoid covers the next 0.65·DimSThk, and SurfaceCoverBox2
                ' covers the last 0.1·DimSThk, from −DimDep − 0.9·DimSThk to −DimDep − DimSThk.
                ' Since 0.25 + 0.65 + 0.1 = 1, the cover's total thickness is DimSThk.
                tempVect = New Vector(-DimDep.Value, 0, 0)
                tempVect_2 = New Vector(0, System.Math.PI, 0)

                tempMat = GetTransformationMatrix(tempVect, tempVect_2)
                tempMat = tempMat_3 * tempMat

                objGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim rectangle_Point_Collections_4 As New System.Collections.ObjectModel.Collection(Of Position)
                rectangle_Point_Collections_4.Add(New Position(0, -DimSW.Value * 0.5, -DimLen.Value * 0.5, False))
                rectangle_Point_Collections_4.Add(New Position(0, DimSW.Value * 0.5, -DimLen.Value * 0.5, False))
                rectangle_Point_Collections_4.Add(New Position(0, DimSW.Value * 0.5, DimLen.Value * 0.5, False))
                rectangle_Point_Collections_4.Add(New Position(0, -DimSW.Value * 0.5, DimLen.Value * 0.5, False))
                rectangle_Point_Collections_4.Add(New Position(0, -DimSW.Value * 0.5, -DimLen.Value * 0.5, False))
                geom3d = New Projection3d(New LineString3d(rectangle_Point_Collections_4),
                                              New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                geom3d.Transform(tempMat)
                'endcode
                SimplePhysical.Outputs("SurfaceCoverBox1") = geom3d
            End If
            'BOX4
            'code box4
            If DimSThk.Value * 0.1 > 0 Then

                ' The outermost slab is 0.6·DimSW by 0.1·DimLen, a small block on the cover face,
                ' and the guard amounts to DimSThk > 0.
                tempVect = New Vector(-DimDep.Value - DimSThk.Value * 0.9, 0, 0)
                tempVect_2 = New Vector(0, System.Math.PI, 0)

                tempMat = GetTransformationMatrix(tempVect, tempVect_2)
                tempMat = tempMat_3 * tempMat

                objGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim rectangle_Point_Collections_5 As New System.Collections.ObjectModel.Collection(Of Position)
                rectangle_Point_Collections_5.Add(New Position(0, -(DimSW.Value * 0.6) * 0.5, -(DimLen.Value * 0.1) * 0.5, False))
                rectangle_Point_Collections_5.Add(New Position(0, DimSW.Value * 0.6 * 0.5, -(DimLen.Value * 0.1) * 0.5, False))
                rectangle_Point_Collections_5.Add(New Position(0, DimSW.Value * 0.6 * 0.5, DimLen.Value * 0.1 * 0.5, False))
                rectangle_Point_Collections_5.Add(New Position(0, -(DimSW.Value * 0.6) * 0.5, DimLen.Value * 0.1 * 0.5, False))
                rectangle_Point_Collections_5.Add(New Position(0, -(DimSW.Value * 0.6) * 0.5, -(DimLen.Value * 0.1) * 0.5, False))
                geom3d = New Projection3d(New LineString3d(rectangle_Point_Collections_5),
                                              New Vector(1, 0, 0), DimSThk.Value * 0.1, True)
                geom3d.Transform(tempMat)
                'endcode
                SimplePhysical.Outputs("SurfaceCoverBox2") = geom3d
            End If
            'BOX5
            'code box5
            Dim alternateTrapezoid As Boolean = True

            ' Unlike the other shapes, the trapezoid has no positive-size guard, so
            ' "SurfaceCoverPrism1" is output on every run. It starts 0.25·DimSThk beyond DimDep,
            ' where SurfaceCoverBox1 ends.
            tempVect = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
            tempVect_2 = New Vector(0, System.Math.PI, 0)

            tempMat = GetTransformationMatrix(tempVect, tempVect_2)
            tempMat = tempMat_3 * tempMat

            objGeomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            geom3d = objGeomHelper.CreateTrapezoid(Me.OccurrenceConnection, DimSW.Value * 0.7, DimLen.Value * 0.7, DimSW.Value * 0.7, DimLen.Value * 0.4, DimSThk.Value * 0.65, alternateTrapezoid)
            ' The fixed matrix has one 1 in each of its first three rows, each in a different
            ' column, so it cyclically swaps the trapezoid's local axes before they are combined
            ' with the placement in tempMat.
            geom3d.Transform(tempMat * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            'endcode
            SimplePhysical.Outputs("SurfaceCoverPrism1") = geom3d

            ' Each of these pairs recomputes tempMat_3 or tempMat_4 as the identity from zero
            ' vectors. None of the outputs above changes as a result.
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_4 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_3 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_4 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_3 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_4 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_3 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_4 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_3 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_4 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_3 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_4 = GetTransformationMatrix(tempVect, tempVect_2)
            tempVect = New Vector(0, 0, 0)
            tempVect_2 = New Vector(0, 0, 0)
            tempMat_3 = GetTransformationMatrix(tempVect, tempVect_2)
        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace.
            Throw
        End Try
    End Sub

    Public Overrides Sub EvaluateAssembly()
        Try
            '_equipment will always be null until the occurrence is created
            _equipment = CType(Occurrence, Equipment)

            'Check for deleted outputs
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A missing output is created, which also places it. An existing output is only
                ' re-placed, and only when the user has not taken control of its behavior;
                ' user-controlled outputs are left as the user set them.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not Me.IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' An output may be deleted on its own only while the user controls its behavior.
                ' This is re-evaluated on every pass because control can change between
                ' evaluations.
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not Me.IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' The ICustomWeightCG implementation in this class has an empty body, so this call
            ' sets no weight or centre of gravity here.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function CreateCablePort1() As BusinessObject
        ' The port is numbered 1 and takes its name from the equipment's part number, which is why
        ' _equipment must already be assigned.
        Dim port As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        ' Assigning to the function name sets the return value. EvaluateCablePort1 then places the
        ' new port at once, so a freshly created port already has a location and normal.
        CreateCablePort1 = port
        EvaluateCablePort1(CreateCablePort1)
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.FaceLocation
        ' The port sits at the end of the hub opposite the side where the hub cylinder starts.
        ' With the defaults, z = (−0.12938125 − 2 × 0.0206375)/2 = −0.085328125 and x = −0.022225.
        Dim translation As Vector = New Vector(-DimHubDist.Value, 0.0, (-DimLen.Value - (2 * DimHubH.Value)) / 2)
        Dim rotation As Vector = New Vector(0, 0.5 * Math.PI, 0)
        ' The local placement is multiplied with the equipment's own matrix, so the port follows
        ' the equipment when it is moved or rotated. The CType is needed because
        ' GetTransformationMatrix returns Object.
        Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, rotation), Matrix4X4)
        port.Location = matrix.Origin
        ' The normal is the composed X axis. The π/2 Y angle turns that axis onto the Z line,
        ' matching the hub cylinder's axis.
        port.NormalVector = matrix.XAxis
    End Sub

    Private Function CreateDatumPoint1() As BusinessObject
        Dim startLocation As New Position(0.0, 0.0, 0.0)
        ' The datum shape starts at the origin in the structural aspect, pointing along +X.
        Dim datumDot As GenericShape = MyBase.CreateDatumShape("DatumPoint1", AspectID.Structural, AxisDirection.XPlus, startLocation, False)
        CreateDatumPoint1 = datumDot
        EvaluateDatumPoint1(CreateDatumPoint1)
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumDot As GenericShape = CType(businessObject, GenericShape)
        Dim childLocation As Position = New Position(0, 0, 0)
        ' Re-anchoring the datum point at the parent's origin on each evaluation keeps it with the
        ' equipment when the equipment moves.
        MyBase.SetChildPositonRelativeToParent(datumDot, childLocation)
    End Sub

    Private Function ArcTan(ByVal d As Double) As Double
        ' Math.Atan returns radians in the open range (−π/2, π/2).
        Return System.Math.Atan(d)
    End Function
#Region "Interface Methods"
    'Replace this method, if you need to calculate custom weight cg.
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub


#End Region

    ''' <summary>
    ''' Snapshots the fields of a PipePortDef into plain fields. NPD is split into a size and a unit
    ''' string, and two flange values are filled only for one termination class.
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
            ' 0.0 otherwise. The combined fields FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are copied in every case.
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
            ' The nominal diameter is stored as two values, the numeric Size and the Units string,
            ' which must be read together.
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
