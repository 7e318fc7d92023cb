' Builds a parametric equipment assembly from a catalog part and ten length inputs: it draws a set
' of solids for the Physical aspect and keeps one datum point and one cable port placed on the
' occurrence. ConstructOutputs creates each solid in local coordinates, then moves it with a
' matrix from GetTransformationMatrix multiplied by a shared offset matrix, and stores it under a
' fixed key. EvaluateAssembly runs separately: it first caches the occurrence as Equipment in
' _equipment, which the cable port methods need. It then creates or re-places each output unless
' the user deleted it or took control of it. The cable port reuses the base X offset and
' DimPortHOffset that place the drawn socket ring, so the two stay aligned when inputs change.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

<CacheOption(CType(4, CacheOptionType))>
<VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class CMPVWall
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    ''' <summary>
    ''' Stays Nothing until EvaluateAssembly casts Occurrence into it; CreateCablePort1 and
    ''' EvaluateCablePort1 dereference it, so they may only run after that cast.
    ''' </summary>
    Private _equipment As Equipment
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Turns a translation and three Euler angles in radians into a 4x4 placement. It forms
    ''' quaternion terms from the half angles, then expands them into rotation columns. Indices 0-3,
    ''' 4-7 and 8-11 hold the X, Y and Z axis columns, 12-14 the translation and 15 the homogeneous
    ''' 1. No return type is declared, so callers receive an Object and assign or CType it to
    ''' Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' Get all the standard trig functions needed
        Dim sin1 As Double = System.Math.Sin(eulerAngles.Y / 2)
        ' The angle vector's Y component feeds sin1/cos1, Z feeds sin2/cos2 and X feeds sin3/cos3;
        ' halving the angle is what the quaternion form needs.
        Dim cos1 As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sin2 As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cos2 As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sin3 As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cos3 As Double = System.Math.Cos(eulerAngles.X / 2)

        ' Get temporary variables to speed up quaternion calculations.
        Dim c1c2 As Double = cos1 * cos2
        Dim s1s2 As Double = sin1 * sin2
        ' For zero angles every sine is 0 and every cosine 1, so qw = qx = qy = 0 and qz = 1. The
        ' diagonal entries below then come out as 1 and all others as 0, leaving a pure
        ' translation.
        Dim qw As Double = sin3 * c1c2 - cos3 * s1s2
        Dim qx As Double = cos3 * sin1 * cos2 + sin3 * cos1 * sin2
        Dim qy As Double = cos3 * cos1 * sin2 - sin3 * sin1 * cos2
        Dim qz As Double = cos3 * c1c2 + sin3 * s1s2

        Dim m As New Matrix4X4

        ' X Column
        m.SetIndexValue(0, qz * qz + qw * qw - qx * qx - qy * qy)
        ' Worked case, angles (0, 0, π/2): sin2 = cos2 ≈ 0.7071 and the other sines are 0. That
        ' gives qy = qz ≈ 0.7071 and qw = qx = 0, so entry 1 = 2·qz·qy = 1, entry 4 = -1, and
        ' entries 0 and 5 are 0. The X column becomes (0,1,0) and the Y column (-1,0,0), a quarter
        ' turn about Z that maps local X onto Y.
        m.SetIndexValue(1, (2 * qw * qx + 2 * qz * qy))
        m.SetIndexValue(2, (2 * qw * qy - 2 * qz * qx))
        m.SetIndexValue(3, 0.0)

        ' Y Column
        m.SetIndexValue(4, (2 * qw * qx - 2 * qz * qy))
        m.SetIndexValue(5, qz * qz - qw * qw + qx * qx - qy * qy)
        m.SetIndexValue(6, (2 * qx * qy + 2 * qz * qw))
        m.SetIndexValue(7, 0.0)

        ' Z Column
        m.SetIndexValue(8, (2 * qw * qy + 2 * qz * qx))
        m.SetIndexValue(9, (2 * qx * qy - 2 * qz * qw))
        m.SetIndexValue(10, qz * qz - qw * qw - qx * qx + qy * qy)
        m.SetIndexValue(11, 0.0)

        ' Translation
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)

        ' W Column
        m.SetIndexValue(15, 1.0)

        Return m
    End Function
    ''' <summary>
    ''' Input index 1 is the catalog part; the InputDouble indices that follow continue from 2.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As Ingr.SP3D.Common.Middle.InputCatalogPart

    ''' <summary>
    ''' Each InputDouble carries its index, name, description and a numeric default;
    ''' ConstructOutputs and EvaluateCablePort1 read them only through .Value. DimBoltDia sets the
    ''' bolt hole radius as half its value, 0.004826 at the default.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.009652)>
    Public DimBoltDia As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' The bolt hole columns sit at Y = ±DimBoltDistH/2, so the columns are DimBoltDistH apart
    ''' (0.28956 at the default).
    ''' </summary>
    <InputDouble(3, "DimBoltDistH", "Bolting Horizontal Distance", 0.28956)>
    Public DimBoltDistH As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Spacing between the two rows of bolt holes. It also sets the mount plates' height
    ''' (2·DimBoltDistV) and enters the Z of oTransMatTemp.
    ''' </summary>
    <InputDouble(4, "DimBoltDistV", "Bolting Vertical Distance", 0.039116)>
    Public DimBoltDistV As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Added to the Z of oTransMatTemp and to the Z of the socket ring.
    ''' </summary>
    <InputDouble(5, "DimBoltDistV2", "Bolting Vertical Distance 2", 0.088392)>
    Public DimBoltDistV2 As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Used only in the socket ring's Z offset, DimBoltDistV2 + DimBoltDistV3, which is 0.092202 at
    ''' the defaults.
    ''' </summary>
    <InputDouble(6, "DimBoltDistV3", "Bolting Vertical Distance 3", 0.00381)>
    Public DimBoltDistV3 As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Drives every size along the long axis. At the default, the corner cylinders sit at Y =
    ''' ±0.85·L/2 ≈ ±0.13677 and the mount plates are centred at ±0.4·L ≈ ±0.12873.
    ''' </summary>
    <InputDouble(7, "DimL", "LED Length", 0.321818)>
    Public DimL As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Both the socket ring's axis and the cable port end up at this Y, so changing it moves them
    ''' together.
    ''' </summary>
    <InputDouble(8, "DimPortHOffset", "Port Horizontal Offset", 0.046736)>
    Public DimPortHOffset As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Inner diameter of the socket ring, whose wall is a fixed 0.005 thick; the default gives
    ''' radii 0.01 and 0.015.
    ''' </summary>
    <InputDouble(9, "DimSocketDia", "Port Socket Diameter", 0.02)>
    Public DimSocketDia As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Sets the base X shift of -0.2625·DimThk (about -0.06654 at the default). It also sets the
    ''' flange profile depths, the ring height (0.1·DimThk) and the bolt hole and mount depth
    ''' (0.0625·DimThk).
    ''' </summary>
    <InputDouble(10, "DimThk", "LED Thickness", 0.253492)>
    Public DimThk As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Sets the corner cylinder radius 0.075·DimW (about 0.02444 at the default), the flange
    ''' profile widths and the cable port's Z of 0.285·DimW.
    ''' </summary>
    <InputDouble(11, "DimW", "LED Width", 0.325882)>
    Public DimW As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Created or refreshed in EvaluateAssembly through CreateDatumPoint1 and EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    ''' <summary>
    ''' Created or refreshed in EvaluateAssembly. Inside CreateCablePort1 and EvaluateCablePort1 a
    ''' local variable of the same name hides this field.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs writes each solid into SimplePhysical.Outputs under a fixed key. A block
    ''' whose guard fails leaves its key unset for that pass.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition


    ''' <summary>
    ''' Every block follows the same order: build a local placement with GetTransformationMatrix,
    ''' multiply it with a shared offset matrix, reset the helper's active matrix, create the solid,
    ''' transform it, then store it. Panel parts and the socket ring use oBaseIntermidiateMat, while
    ''' bolt holes and mount plates use oTransMatTemp. Any exception is rethrown unchanged.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim oSymbolGeomHlpr As SymbolGeometryHelper
        Dim vTransVector As Vector
        Dim vRotationVector As Vector
        Dim oControlPoint As ControlPoint
        ' Dimension Geom3d variables for construction
        Dim lGeom3d As Geometry3d
        Dim oBusinessObject As Ingr.SP3D.Common.Middle.BusinessObject
        Dim oPointList As List(Of Position)
        Dim oOutPutColl As Collection(Of Position)
        Dim oPointColl As Collection(Of Position)
        Try
            oSymbolGeomHlpr = New SymbolGeometryHelper

            ' Delare all transformation matrixes
            Dim oRotatedMat As New Matrix4X4
            Dim oBaseIntermidiateMat As New Matrix4X4
            Dim oTransMatTemp As New Matrix4X4


            ' Add Panel Outputs
            'Base MTX
            vTransVector = New Vector((-1 * DimThk.Value * 0.2 - DimThk.Value * 0.0625), 0.0, 0.0)
            vRotationVector = New Vector(0.0, 0.0, 0.0)
            ' A pure shift of -(0.2 + 0.0625)·DimThk along X, about -0.06654 with the default
            ' DimThk of 0.253492.
            oBaseIntermidiateMat = GetTransformationMatrix(vTransVector, vRotationVector)

            'VerticalHole1mtx
            If 0.15 * DimL.Value / 2 > 0 Then
                ' The guard 0.15·DimL/2 > 0 holds exactly when DimL is positive, so a zero or
                ' negative DimL leaves Cylinder1 unset.
                vTransVector = New Vector(0, 1 * DimL.Value * 0.85 / 2, 0)
                ' Quarter turn about Z, which maps local X onto Y as traced in
                ' GetTransformationMatrix.
                vRotationVector = New Vector(0, 0, 1.5707963267948966)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oBaseIntermidiateMat * oRotatedMat
                ' A fresh Matrix4X4 is set before each creation, so no placement from an earlier
                ' block carries into the helper. The solid's whole placement comes from the
                ' Transform call.
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                ' Radius 0.075·DimW and length 0.075·DimL; at the defaults about 0.02444 and
                ' 0.02414.
                lGeom3d = oSymbolGeomHlpr.CreateCylinder(OccurrenceConnection, 0.15 * DimW.Value / 2, 0.15 * DimL.Value / 2)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("Cylinder1") = lGeom3d
            End If
            'VerticalHole2mtx
            If 0.15 * DimL.Value / 2 > 0 Then
                vTransVector = New Vector(0, -1.0 * DimL.Value * 0.85 / 2, 0)
                ' The same quarter turn about Z as Cylinder1, plus a half turn about Y, at the
                ' mirrored Y of -0.85·DimL/2.
                vRotationVector = New Vector(0, -3.141592653589793, 1.5707963267948966)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oBaseIntermidiateMat * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                lGeom3d = oSymbolGeomHlpr.CreateCylinder(OccurrenceConnection, 0.15 * DimW.Value / 2, 0.15 * DimL.Value / 2)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("Cylinder2") = lGeom3d
            End If
            'VerticalFlangelowermtx
            If 0.85 * DimL.Value > 0 Then
                vTransVector = New Vector((DimThk.Value * 0.2), -1.0 * DimL.Value * 0.85 / 2, (DimW.Value * 0.2))
                vRotationVector = New Vector(0, 0, 1.5707963267948966)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oBaseIntermidiateMat * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                ' The profile lies in the local YZ plane (every X is 0), and its last point
                ' repeats the first so the outline is closed.
                oOutPutColl = New Collection(Of Position)
                oOutPutColl.Add(New Position((0), (0), (-DimW.Value * 0.3125)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.35), (-1 * DimW.Value * 0.375)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.5), (DimW.Value * 0.15)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.0625), (DimW.Value * 0.15)))
                oOutPutColl.Add(New Position((0), (0), (DimW.Value * 0.0625)))
                oOutPutColl.Add(New Position((0), (0), (-DimW.Value * 0.3125)))
                ' The outline is extruded 0.85·DimL along local X (about 0.27355 at the default).
                ' After the quarter turn about Z, that run covers Y from -0.425·L to +0.425·L,
                ' centred on the part.
                lGeom3d = New Projection3d(New LineString3d(oOutPutColl), New Vector(1, 0, 0), DimL.Value * 0.85, True)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("ExtrudedSolid1") = lGeom3d
            End If

            'VerticalFlangeUppermtx
            If 0.85 * DimL.Value > 0 Then
                ' Same placement as ExtrudedSolid1. Both outlines contain the points (0.0625·T,
                ' 0.15·W) and (0.5·T, 0.15·W), so the two flanges meet along that edge.
                vTransVector = New Vector((DimThk.Value * 0.2), -(DimL.Value * 0.85 / 2), (DimW.Value * 0.2))
                vRotationVector = New Vector(0, 0, 1.5707963267948966)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oBaseIntermidiateMat * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                oOutPutColl = New Collection(Of Position)
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.0625), (DimW.Value * 0.15)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.5), (DimW.Value * 0.15)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.9375), (DimW.Value * 0.5)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.6875), (DimW.Value * 0.475)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.0625), (DimW.Value * 0.15)))
                lGeom3d = New Projection3d(New LineString3d(oOutPutColl), New Vector(1, 0, 0), DimL.Value * 0.85, True)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("ExtrudedSolid2") = lGeom3d
            End If
            'VerticalLatchmtx
            If 0.2 * DimL.Value > 0 Then
                ' Starts at Y = -0.1·DimL and is extruded 0.2·DimL, so the latch is centred on Y =
                ' 0. Its outline shares the point (0.35·T, -0.375·W) with the lower flange.
                vTransVector = New Vector((DimThk.Value * 0.2), -(DimL.Value * 0.2 / 2), (DimW.Value * 0.2))
                vRotationVector = New Vector(0, 0, 1.5707963267948966)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oBaseIntermidiateMat * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                oOutPutColl = New Collection(Of Position)
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.28125), (-1 * DimW.Value * 0.495)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.3125), (-1 * DimW.Value * 0.5)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.35), (-1 * DimW.Value * 0.375)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.31875), (-1 * DimW.Value * 0.37)))
                oOutPutColl.Add(New Position((0), (DimThk.Value * 0.28125), (-1 * DimW.Value * 0.495)))
                lGeom3d = New Projection3d(New LineString3d(oOutPutColl), New Vector(1, 0, 0), DimL.Value * 0.2, True)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("ExtrudedSolid3") = lGeom3d
            End If

            'Base MTX
            Dim Mirror As Boolean = True

            'MountPortSocket
            vTransVector = New Vector((DimThk.Value * 0.2 - DimThk.Value * 0.1 * 0.5), (DimPortHOffset.Value - (1 * 0.0025 + DimSocketDia.Value * 0.5)), 1 * (DimBoltDistV2.Value + DimBoltDistV3.Value))
            vRotationVector = New Vector(1 * 0, 1 * 1.5707963267948966, 0)
            ' The Y offset subtracts 0.0025 + DimSocketDia/2, the same distance the revolution
            ' axis sits from the profile. The quarter turn about Y leaves Y unchanged, so the
            ' ring's axis lands at Y = DimPortHOffset.
            oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
            oRotatedMat = oBaseIntermidiateMat * oRotatedMat
            oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
            ' A rectangle 0.005 wide in Y and 0.1·DimThk tall in Z, closed by repeating its first
            ' point.
            oOutPutColl = New Collection(Of Position)
            oOutPutColl.Add(New Position(0, -0.0025, -((DimThk.Value * 0.1)) / 2))
            oOutPutColl.Add(New Position(0, -0.0025, DimThk.Value * 0.1 / 2))
            oOutPutColl.Add(New Position(0, 0.0025, DimThk.Value * 0.1 / 2))
            oOutPutColl.Add(New Position(0, 0.0025, -((DimThk.Value * 0.1)) / 2))
            oOutPutColl.Add(New Position(0, -0.0025, -((DimThk.Value * 0.1)) / 2))
            ' Revolving a full 2π about a Z-parallel axis at Y = 0.0025 + r puts the rectangle
            ' between radius r and r + 0.005. With DimSocketDia 0.02 that is a ring from 0.01 to
            ' 0.015, about 0.02535 high.
            lGeom3d = New Revolution3d(New LineString3d(oOutPutColl), New Vector(0, 0, 1), New Position(0, 0.0025 + DimSocketDia.Value * 0.5, 0), 6.283185307179586, True)
            lGeom3d.Transform(oRotatedMat)
            SimplePhysical.Outputs("PortSocket") = lGeom3d

            'Helps mirror the holes to the other side
            vTransVector = New Vector(0, 0, ((-1) * (-DimBoltDistV.Value * 0.375 + DimBoltDistV.Value) + DimBoltDistV2.Value))
            vRotationVector = New Vector(0, 0, 0)
            ' Z = DimBoltDistV2 - 0.625·DimBoltDistV, which is 0.088392 - 0.0244475 = 0.0639445 at
            ' the defaults. Blocks using this matrix get no base X shift.
            oTransMatTemp = GetTransformationMatrix(vTransVector, vRotationVector)
            ' Holds exactly when DimThk is positive; the same guard covers all four holes and both
            ' mount plates.
            If DimThk.Value * 0.0625 > 0 Then
                ' Local Z -0.375·V here and 0.625·V for Cylinder21 differ by exactly DimBoltDistV,
                ' which sets the row spacing whatever oTransMatTemp adds.
                vTransVector = New Vector(0, (DimBoltDistH.Value / 2), (-DimBoltDistV.Value * 0.375))
                vRotationVector = New Vector(0, -3.141592653589793, 0)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oTransMatTemp * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                ' Radius DimBoltDia/2 and depth 0.0625·DimThk, about 0.004826 and 0.01584 at the
                ' defaults.
                lGeom3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2, DimThk.Value * 0.0625)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("Cylinder11") = lGeom3d
            End If

            'mtx2
            If DimThk.Value * 0.0625 > 0 Then
                vTransVector = New Vector(0, (DimBoltDistH.Value / 2), (-DimBoltDistV.Value * 0.375 + DimBoltDistV.Value))
                vRotationVector = New Vector(0, -3.141592653589793, 0)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oTransMatTemp * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                lGeom3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2, DimThk.Value * 0.0625)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("Cylinder21") = lGeom3d
            End If

            'mtx3
            If DimThk.Value * 0.0625 > 0 Then
                ' Mirror of Cylinder11 across Y = 0, in the same row.
                vTransVector = New Vector(0, -DimBoltDistH.Value / 2, -DimBoltDistV.Value * 0.375)
                vRotationVector = New Vector(0, -3.141592653589793, 0)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oTransMatTemp * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                lGeom3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2, DimThk.Value * 0.0625)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("Cylinder31") = lGeom3d
            End If
            'mtx4
            If DimThk.Value * 0.0625 > 0 Then
                ' -1·(0.375·V - V) equals 0.625·V, the same row as Cylinder21.
                vTransVector = New Vector(0, -1 * DimBoltDistH.Value / 2, -1 * (DimBoltDistV.Value * 0.375 - DimBoltDistV.Value))
                vRotationVector = New Vector(0, -3.141592653589793, 0)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oTransMatTemp * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                lGeom3d = oSymbolGeomHlpr.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2, DimThk.Value * 0.0625)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("Cylinder41") = lGeom3d
            End If

            'Mount 1
            If DimThk.Value * 0.0625 > 0 Then
                ' -0.1·L + 0.5·L puts Mount1's centre at Y = 0.4·L, so the plate spans 0.3·L to
                ' 0.5·L and ends flush with half the length.
                vTransVector = New Vector(1 * 0.0, -DimL.Value * 0.2 / 2 + DimL.Value / 2, 1 * 0.0)
                vRotationVector = New Vector(0, -3.141592653589793, 0)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oTransMatTemp * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                oOutPutColl = New Collection(Of Position)
                ' A rectangle 0.2·DimL wide and 2·DimBoltDistV tall, centred on the local origin.
                oOutPutColl.Add(New Position((0), (-DimL.Value * 0.2) / 2, (-DimBoltDistV.Value * 2) / 2, False))
                oOutPutColl.Add(New Position((0), (DimL.Value * 0.2 / 2), (-DimBoltDistV.Value * 2) / 2, False))
                oOutPutColl.Add(New Position((0), (DimL.Value * 0.2) / 2, (DimBoltDistV.Value * 2 / 2), False))
                oOutPutColl.Add(New Position((0), (-DimL.Value * 0.2) / 2, (DimBoltDistV.Value * 2 / 2), False))
                oOutPutColl.Add(New Position((0), (-DimL.Value * 0.2) / 2, (-DimBoltDistV.Value * 2) / 2, False))
                ' Extruded to the same depth, 0.0625·DimThk, as the bolt holes.
                lGeom3d = New Projection3d(New LineString3d(oOutPutColl), New Vector(1, 0, 0), (DimThk.Value * 0.0625), True)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("Mount1") = lGeom3d
            End If

            'Mount 2
            If DimThk.Value * 0.0625 > 0 Then
                ' Mirror of Mount1 at Y = -0.4·L.
                vTransVector = New Vector(1 * 0.0, DimL.Value * 0.2 / 2 - DimL.Value / 2, 1 * 0.0)
                vRotationVector = New Vector(0, -3.141592653589793, 0)
                oRotatedMat = GetTransformationMatrix(vTransVector, vRotationVector)
                oRotatedMat = oTransMatTemp * oRotatedMat
                oSymbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                oOutPutColl = New Collection(Of Position)
                oOutPutColl.Add(New Position((0), (-DimL.Value * 0.2) / 2, (-DimBoltDistV.Value * 2) / 2, False))
                oOutPutColl.Add(New Position((0), (DimL.Value * 0.2 / 2), (-DimBoltDistV.Value * 2) / 2, False))
                oOutPutColl.Add(New Position((0), (DimL.Value * 0.2) / 2, (DimBoltDistV.Value * 2 / 2), False))
                oOutPutColl.Add(New Position((0), (-DimL.Value * 0.2) / 2, (DimBoltDistV.Value * 2 / 2), False))
                oOutPutColl.Add(New Position((0), (-DimL.Value * 0.2) / 2, (-DimBoltDistV.Value * 2) / 2, False))
                lGeom3d = New Projection3d(New LineString3d(oOutPutColl), New Vector(1, 0, 0), (DimThk.Value * 0.0625), True)
                lGeom3d.Transform(oRotatedMat)
                SimplePhysical.Outputs("Mount2") = lGeom3d
            End If
            'Base MTX
            vTransVector = New Vector((-1 * DimThk.Value * 0.2 - DimThk.Value * 0.0625), 0, 0)
            vRotationVector = New Vector(0, 0, 0)
            oBaseIntermidiateMat = GetTransformationMatrix(vTransVector, vRotationVector)
            vTransVector = New Vector(0, 0, ((-1) * (-DimBoltDistV.Value * 0.375 + DimBoltDistV.Value) + DimBoltDistV2.Value))
            vRotationVector = New Vector(0, 0, 0)
            oTransMatTemp = GetTransformationMatrix(vTransVector, vRotationVector)
            'Base MTX
            vTransVector = New Vector((-1 * DimThk.Value * 0.2 - DimThk.Value * 0.0625), 0, 0)
            vRotationVector = New Vector(0, 0, 0)
            oBaseIntermidiateMat = GetTransformationMatrix(vTransVector, vRotationVector)
            vTransVector = New Vector(0, 0, ((-1) * (-DimBoltDistV.Value * 0.375 + DimBoltDistV.Value) + DimBoltDistV2.Value))
            vRotationVector = New Vector(0, 0, 0)
            oTransMatTemp = GetTransformationMatrix(vTransVector, vRotationVector)
            'Base MTX
            vTransVector = New Vector((-1 * DimThk.Value * 0.2 - DimThk.Value * 0.0625), 0, 0)
            vRotationVector = New Vector(0, 0, 0)
            oBaseIntermidiateMat = GetTransformationMatrix(vTransVector, vRotationVector)
            vTransVector = New Vector(0, 0, ((-1) * (-DimBoltDistV.Value * 0.375 + DimBoltDistV.Value) + DimBoltDistV2.Value))
            vRotationVector = New Vector(0, 0, 0)
            oTransMatTemp = GetTransformationMatrix(vTransVector, vRotationVector)
            'Base MTX
            vTransVector = New Vector((-1 * DimThk.Value * 0.2 - DimThk.Value * 0.0625), 0, 0)
            vRotationVector = New Vector(0, 0, 0)
            oBaseIntermidiateMat = GetTransformationMatrix(vTransVector, vRotationVector)
            vTransVector = New Vector(0, 0, ((-1) * (-DimBoltDistV.Value * 0.375 + DimBoltDistV.Value) + DimBoltDistV2.Value))
            vRotationVector = New Vector(0, 0, 0)
            oTransMatTemp = GetTransformationMatrix(vTransVector, vRotationVector)
            'Base MTX
            vTransVector = New Vector((-1 * DimThk.Value * 0.2 - DimThk.Value * 0.0625), 0, 0)
            vRotationVector = New Vector(0, 0, 0)
            oBaseIntermidiateMat = GetTransformationMatrix(vTransVector, vRotationVector)
            vTransVector = New Vector(0, 0, ((-1) * (-DimBoltDistV.Value * 0.375 + DimBoltDistV.Value) + DimBoltDistV2.Value))
            vRotationVector = New Vector(0, 0, 0)
            oTransMatTemp = GetTransformationMatrix(vTransVector, vRotationVector)
            'Base MTX
            vTransVector = New Vector((-1 * DimThk.Value * 0.2 - DimThk.Value * 0.0625), 0, 0)
            vRotationVector = New Vector(0, 0, 0)
            oBaseIntermidiateMat = GetTransformationMatrix(vTransVector, vRotationVector)
            vTransVector = New Vector(0, 0, ((-1) * (-DimBoltDistV.Value * 0.375 + DimBoltDistV.Value) + DimBoltDistV2.Value))
            vRotationVector = New Vector(0, 0, 0)
            oTransMatTemp = GetTransformationMatrix(vTransVector, vRotationVector)
        Catch ex As Exception
            ' Handle this exception at a higher level.
            Throw
        End Try
    End Sub


    ' Implementation of business logic that generates output behavior(s) for this assembly occurrence.

    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must come first, because CreateCablePort1 reads the part number and
            ' EvaluateCablePort1 reads the matrix. DirectCast throws if the occurrence is not
            ' Equipment, and the Catch rethrows that exception.
            _equipment = DirectCast(Occurrence, Equipment)


            ' Each output follows the same pattern: skip it if the user deleted it, create it if
            ' absent, and re-place it only while the user does not control it.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Updated on every pass, so an output becomes independently deletable as soon as
                ' the user takes control of it.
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

            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            ' Handle this exception at a higher level.
            Throw
        End Try
    End Sub

    '''*******************************************************************************************************************************************
    '''  <summary>
    '''  <remarks> Method used to create , <c>CablePort1</c> on an equipment assembly.</remarks>
    '''  </summary>
    '''*******************************************************************************************************************************************
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        ' Reached only when CablePort1.Output is Nothing. The new port is placed through
        ' EvaluateCablePort1 before it is returned, so the caller never stores an unplaced port.
        Dim CablePort1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        ' Me. is required because the local CablePort1 hides the field of the same name.
        CablePort1.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim cablePortObject As Ingr.SP3D.Common.Middle.BusinessObject = CablePort1
        EvaluateCablePort1(cablePortObject)
        Return cablePortObject
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim CablePort1 As CablePort = DirectCast(businessObject, CablePort)
        ' The placement type is set again on every evaluation, not only at creation.
        CablePort1.PortConstraint.PortPlacementType = CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)

        'Base MTX
        Dim vTransVector As Vector
        Dim vRotationVector As Vector
        Dim oPortMatrix As New Matrix4X4
        vTransVector = New Vector((-1 * DimThk.Value * 0.2 - DimThk.Value * 0.0625), 0, 0)
        vRotationVector = New Vector(0, 0, 0)
        ' Repeats the base shift from ConstructOutputs, -0.2625·DimThk along X, so the port and
        ' the drawn panel share an origin.
        oPortMatrix = GetTransformationMatrix(vTransVector, vRotationVector)

        ' At the defaults this is (0.0253492, 0.046736, about 0.09288).
        Dim portTranslation As New Vector((DimThk.Value * 0.1), DimPortHOffset.Value, (0.085 * DimW.Value + DimW.Value * 0.2))
        Dim portRotation As New Vector(0, 0, 0)
        ' Both local matrices are pure translations, so their rotation parts are the identity and
        ' the offsets add. The combined offset is X = 0.1·T - 0.2625·T = -0.1625·T (about
        ' -0.04119), Y = DimPortHOffset and Z = 0.285·DimW. The CType converts the Object that
        ' GetTransformationMatrix returns.
        Dim resultMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(portTranslation, portRotation), Matrix4X4) * oPortMatrix
        CablePort1.Location = resultMatrix.Origin
        ' No local rotation is applied, so the port's normal is the equipment matrix's X axis.
        CablePort1.NormalVector = resultMatrix.XAxis

    End Sub


    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim vectorZero As New Position(0, 0, 0)

        ' Creates a datum shape at the origin; the name and the numeric and flag arguments are
        ' passed exactly as given.
        Dim DatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", 256, AxisDirection.None, vectorZero, False)
        Dim datumObject As Ingr.SP3D.Common.Middle.BusinessObject = DatumPoint1
        EvaluateDatumPoint1(datumObject)
        Return datumObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim DatumPoint1 As GenericShape = DirectCast(businessObject, GenericShape)
        Dim datumPosition As Position = New Position(0, 0, 0)
        ' Re-pins the datum at the parent's origin on each evaluation not under user control.
        SetChildPositonRelativeToParent(DatumPoint1, datumPosition)
    End Sub

    '******************************************************************************************************************************* '
    'Functions 
    '******************************************************************************************************************************* '

    'tangent 
    Private Function ArcTan(ByVal d As Double) As Double
        ' Returns the angle in radians, between -π/2 and π/2.
        Return Math.Atan(d)
    End Function
    ' Custom mass calculation
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub

    ''' <summary>
    ''' Flattens a PipePortDef into plain public fields, copying each value once at construction.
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
            ' Only when TerminationClass is 5 do FlangeProjection and SeatingDepth take the offset
            ' and depth values; for any other class both are 0. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are copied in every case.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            ' The flow direction enum goes through CInt before widening into the Long field.
            FlowDirection = CInt(pipePortDef.FlowDirection)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal size and its unit string are kept in separate fields.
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
