' Builds a parametric equipment symbol. ConstructOutputs turns the dimension inputs into extruded
' boxes, plates and cylinders on the Physical aspect. EvaluateAssembly creates or re-evaluates a
' datum point and a cable port. Each extruded solid is a closed rectangle in the local YZ plane
' pushed along X, and each solid is moved into place by a 4x4 matrix from GetTransformationMatrix.
' Most parts are also composed with one shared frame, matrix2, so they move and turn together,
' while the two cover plates are placed without it. EvaluateAssembly must set _equipment before
' the cable port methods run, because they read its part number and matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle


''' <summary>
''' Cached symbol with variable outputs. A Physical output is written only when its guard holds, so
''' the set of named outputs present can change with the inputs.
''' </summary>
<CacheOption(Ingr.SP3D.Common.Middle.CacheOptionType.Cached), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class D2D_B

    ''' <summary>
    ''' Used for developers to use convenience methods like the logger.         
    ''' </summary>
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG


#Region "Private Fields"
    ''' <summary>
    ''' Used to store the Equipment instance that this class instance wraps
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment
#End Region

#Region "Input Definitions"

    ' Input Definitions - The official definitions for all inputs from the interface
    ' ***Do not add, remove, or modify any of the InputDefinitions within the region
    ' ***Do not change the 'Index', 'Name' or 'Description'; these come from the interface
    ' ***Do not change the PropertyName (variable declared As) unless the new name is in the interface

    ''' <summary>
    ''' The Catalog-Part object.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' These are the catalog dimension inputs with their default values; the interface fixes their
    ''' index order, names and descriptions. DimGenA1 is read only by the cable port placement,
    ''' while the rest feed the geometry in ConstructOutputs.
    ''' </summary>
    <InputDouble(2, "DimGenA1", "A1", 0.1016)> Public DimGenA1 As InputDouble
    <InputDouble(3, "DimH_LU", "Panel Low to Upper Height", 0.288798)> Public DimH_LU As InputDouble
    <InputDouble(4, "DimH_LU2", "Panel Low to Upper Height2", 1.228344)> Public DimH_LU2 As InputDouble
    <InputDouble(5, "DimH_U", "Panel Upper Height", 0.283464)> Public DimH_U As InputDouble
    <InputDouble(6, "DimL_LU", "Panel Low to Upper Length", 0.046482)> Public DimL_LU As InputDouble
    <InputDouble(7, "DimPnlH", "Panel Low Height", 0.156718)> Public DimPnlH As InputDouble
    <InputDouble(8, "DimPnlH2", "Panel Low Height2", 0.43815)> Public DimPnlH2 As InputDouble
    ''' <summary>
    ''' The interface names DimPlateDep and DimPlateLen are bound to fields named DimPnlPltDep and
    ''' DimPnlPltLen, which is how the geometry code refers to them.
    ''' </summary>
    <InputDouble(9, "DimPlateDep", "Panel Plate Depth", 0.0381)> Public DimPnlPltDep As InputDouble
    <InputDouble(10, "DimPlateLen", "Panel Plate Length", 0.3048)> Public DimPnlPltLen As InputDouble
    <InputDouble(11, "DimPnlW", "Panel Low Width", 0.555752)> Public DimPnlW As InputDouble
    <InputDouble(12, "DimW_U", "Panel Upper Width", 0.511048)> Public DimW_U As InputDouble


#End Region

#Region "Output Definitions"

    ' Output Definitions - The official definitions for all outputs from the interface
    ' ***AssemblyOutput items define the data to send to the WeightCG
    ' ***Do not add, remove, or modify any of the OutputDefinitions within the region
    ' ***Do not change the 'Index', 'Name' or 'Description'; these come from the interface
    ' ***Do not change the PropertyName (variable declared as) unless the new name is in the interface


    ''' <summary>
    ''' Cable Port 1 - Distribution Port 1
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"),
   CustomPropertyManagement("IJNOZZLEORIENTATION",
                       CustomPropertyStatus.PartHasInputPort)>
    Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' Datum Point 1
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"),
    CustomPropertyManagement("IJUADATUMSHAPE",
                        CustomPropertyStatus.PartHasNoSometimes)>
    Public DatumPoint1 As AssemblyOutput

#End Region

#Region "Aspect Definitions"
    ''' <summary>
    ''' The Simple Physical Aspect Definition
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", Ingr.SP3D.Common.Middle.AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

#End Region
#Region "Construct Outputs"

    ''' <summary>
    ''' Builds a 4x4 placement matrix from a translation and three Euler angles in radians, by way
    ''' of a unit quaternion. The function has no As clause, so it returns Object. Assigning the
    ''' result to a Matrix4X4 variable converts it back, and EvaluateCablePort1 casts it explicitly.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Four slots, because Dim q(3) allocates indices 0 through 3. Indices 0 to 2 hold the
        ' vector part and index 3 the scalar part.
        Dim quaternion(3) As Double
        ' sinx and cosx take half of the Y angle, siny and cosy half of the Z angle, and sinz and
        ' cosz half of the X angle. Half angles are used because a quaternion encodes a rotation
        ' by theta with the sine and cosine of theta/2.
        Dim sinx As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosx As Double = Math.Cos(eulerAngles.Y / 2)
        Dim siny As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosy As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinz As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosz As Double = Math.Cos(eulerAngles.X / 2)
        ' cosyz and sinyz are shared by components 0 and 3 below.
        Dim cosyz As Double = cosx * cosy
        Dim sinyz As Double = sinx * siny
        ' Worked example with all angles zero: every sine is 0 and every cosine is 1, so the
        ' quaternion is (0, 0, 0, 1). That is the identity rotation, and the resulting matrix is a
        ' pure translation.
        quaternion(0) = sinz * cosyz - cosz * sinyz
        quaternion(1) = cosz * sinx * cosy + sinz * cosx * siny
        quaternion(2) = cosz * cosx * siny - sinz * sinx * cosy
        quaternion(3) = cosz * cosyz + sinz * sinyz

        'Form the rotation Quaternion from the euler angles
        Dim retValue As Matrix4X4 = New Matrix4X4
        ' Elements 0 to 10 hold the rotation matrix of the quaternion. Each diagonal entry is q3
        ' squared plus one squared vector term minus the other two. Example with the Z angle at pi
        ' and the others zero: siny = 1 and cosy = 0, giving q = (0, 0, 1, 0). Elements 0 and 5
        ' then become -1 and element 10 becomes 1, which flips X and Y.
        retValue.SetIndexValue(0, quaternion(3) * quaternion(3) + quaternion(0) * quaternion(0) - quaternion(1) * quaternion(1) - quaternion(2) * quaternion(2))
        retValue.SetIndexValue(1, 2 * quaternion(0) * quaternion(1) + 2 * quaternion(3) * quaternion(2))
        retValue.SetIndexValue(2, 2 * quaternion(0) * quaternion(2) - 2 * quaternion(3) * quaternion(1))
        ' Elements 3, 7 and 11 stay zero and element 15 is 1, so the matrix stays affine with no
        ' projective part.
        retValue.SetIndexValue(3, 0)

        retValue.SetIndexValue(4, 2 * quaternion(0) * quaternion(1) - 2 * quaternion(3) * quaternion(2))
        retValue.SetIndexValue(5, quaternion(3) * quaternion(3) - quaternion(0) * quaternion(0) + quaternion(1) * quaternion(1) - quaternion(2) * quaternion(2))
        retValue.SetIndexValue(6, 2 * quaternion(1) * quaternion(2) + 2 * quaternion(3) * quaternion(0))
        retValue.SetIndexValue(7, 0)

        retValue.SetIndexValue(8, 2 * quaternion(0) * quaternion(2) + 2 * quaternion(3) * quaternion(1))
        retValue.SetIndexValue(9, 2 * quaternion(1) * quaternion(2) - 2 * quaternion(3) * quaternion(0))
        retValue.SetIndexValue(10, quaternion(3) * quaternion(3) - quaternion(0) * quaternion(0) - quaternion(1) * quaternion(1) + quaternion(2) * quaternion(2))
        retValue.SetIndexValue(11, 0)

        ' The translation occupies elements 12 to 14. The rotation turns geometry about its own
        ' local origin, and the translation then places that origin at the given point.
        retValue.SetIndexValue(12, translation.X)
        retValue.SetIndexValue(13, translation.Y)
        retValue.SetIndexValue(14, translation.Z)
        retValue.SetIndexValue(15, 1)

        Return retValue
    End Function

    ''' <summary>
    ''' Output Construction - Constructs the necessary outputs: physical aspect, graphical representation and connections
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Dim SymbolGeometryHelper As SymbolGeometryHelper
        Dim Geom3D As Geometry3d
        Dim Origin As Vector
        Dim EulerAngle As Vector

        Try
            ' One helper serves the whole method. It creates the cylinders, while the extruded
            ' boxes are built directly as Projection3d objects.
            SymbolGeometryHelper = New SymbolGeometryHelper

            ' matrix is rebuilt for each part. matrix2 holds the shared frame that most parts are
            ' composed with, so it must be set before the first part that uses it.
            Dim matrix, matrix2 As Matrix4X4
            matrix = New Matrix4X4
            matrix2 = New Matrix4X4

            ' Dividing by 8 does not change the sign, so this guard is the same as DimL_LU > 0.
            ' With zero or negative DimL_LU neither cover plate is produced, which avoids a zero
            ' or negative extrusion length.
            If DimL_LU.Value / 8 > 0 Then

                ' The plate sits a quarter of (1.05 DimPnlW - DimPnlH/2) toward +X. With the
                ' default inputs X is (0.58354 - 0.07836) / 4 ≈ 0.1263, Y is -(0.05345 + 0.18593 +
                ' 0.01905 + 0.00861) ≈ -0.2670, and Z is -0.3048/5 ≈ -0.0610.
                Origin = New Vector((DimPnlW.Value * 1.05 - (DimPnlH.Value / 2)) / 4, -(DimL_LU.Value * 1.15) - (DimL_LU.Value * 4) - (DimPnlPltDep.Value / 2) - (DimL_LU.Value / 3) / 1.8, -(DimPnlPltLen.Value / 5))
                EulerAngle = New Vector(0, 0, 0)

                ' Zero angles give a pure translation, so the plate is only shifted, never turned.
                matrix = GetTransformationMatrix(Origin, EulerAngle)

                ' The helper's active matrix is reset before each part so that an earlier
                ' placement does not carry into the next one. Only the explicit Transform call
                ' positions the solid.
                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                ' The profile is a rectangle in the local YZ plane (X = 0), DimPnlPltDep by
                ' DimPnlPltLen and centred on the origin. The fifth point repeats the first so the
                ' line string closes.
                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -(DimPnlPltDep.Value / 2), -(DimPnlPltLen.Value / 2), False))
                PointsCover.Add(New Position(0, (DimPnlPltDep.Value / 2), -(DimPnlPltLen.Value / 2), False))
                PointsCover.Add(New Position(0, (DimPnlPltDep.Value / 2), (DimPnlPltLen.Value / 2), False))
                PointsCover.Add(New Position(0, -(DimPnlPltDep.Value / 2), (DimPnlPltLen.Value / 2), False))
                PointsCover.Add(New Position(0, -(DimPnlPltDep.Value / 2), -(DimPnlPltLen.Value / 2), False))

                ' Extruding the closed profile along +X by DimL_LU/8 leaves the plate's near face
                ' at local X = 0, so the origin marks a face rather than the centre. The final
                ' True argument asks for closed ends, which makes the result a solid.
                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                (DimL_LU.Value / 8), True)

                ' The cover plates are not composed with matrix2, so they are placed directly in
                ' the symbol's own coordinates.
                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("CoverPlate") = Geom3D
            End If
            If DimL_LU.Value / 8 > 0 Then

                ' Mirror of CoverPlate: everything is the same except the X offset is negated. The
                ' two plates sit symmetrically about X = 0, and both extrude toward +X.
                Origin = New Vector(-((DimPnlW.Value * 1.05 - (DimPnlH.Value / 2)) / 4), -(DimL_LU.Value * 1.15) - (DimL_LU.Value * 4) - (DimPnlPltDep.Value / 2) - (DimL_LU.Value / 3) / 1.8, -(DimPnlPltLen.Value / 5))
                EulerAngle = New Vector(0, 0, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -(DimPnlPltDep.Value / 2), -(DimPnlPltLen.Value / 2), False))
                PointsCover.Add(New Position(0, (DimPnlPltDep.Value / 2), -(DimPnlPltLen.Value / 2), False))
                PointsCover.Add(New Position(0, (DimPnlPltDep.Value / 2), (DimPnlPltLen.Value / 2), False))
                PointsCover.Add(New Position(0, -(DimPnlPltDep.Value / 2), (DimPnlPltLen.Value / 2), False))
                PointsCover.Add(New Position(0, -(DimPnlPltDep.Value / 2), -(DimPnlPltLen.Value / 2), False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                (DimL_LU.Value / 8), True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("CoverPlate2") = Geom3D
            End If

            ' Shared frame for every later part. VB's / is floating division, so 3 / 2 * Math.PI
            ' gives an X angle of 1.5 pi, with pi about Y. The translation shifts the layout by
            ' -(4L + 1.15L + L/6) in Y and -(DimPnlH2/2 + DimPnlH) in Z, where L is DimL_LU.
            Origin = New Vector(0, -(DimL_LU.Value * 4) - (DimL_LU.Value * 1.15) - (DimL_LU.Value / 3) / 2, -(((DimPnlH2.Value / 2) + DimPnlH.Value)))
            EulerAngle = New Vector(3 / 2 * Math.PI, Math.PI, 0)

            matrix2 = GetTransformationMatrix(Origin, EulerAngle)

            ' Four small bolt blocks sit at X = ±DimW_U/2, with Y at either DimPnlH + DimPnlH2 +
            ' DimH_LU or that value plus DimH_U. Each block is DimW_U/8 long, DimH_U/8 tall and
            ' DimL_LU/8 deep. The guard is the same as DimW_U > 0.
            If DimW_U.Value / 8 > 0 Then
                ' Z works out to 1.15L + 4L + L/6 - L/16 - L = 4.2542 DimL_LU, which is about
                ' 0.1977 with the default input.
                Origin = New Vector(-DimW_U.Value / 2, (DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value), DimL_LU.Value * 1.15 + DimL_LU.Value * 4 + (DimL_LU.Value / 3) / 2 - (DimL_LU.Value / 8) / 2 - DimL_LU.Value)
                EulerAngle = New Vector(0, 0, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                ' Composing with matrix2 puts the part into the shared frame. Keep the order
                ' matrix2 * matrix: matrix products don't commute, and swapping them would rotate
                ' the part's own offset differently.
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, ((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, ((DimH_U.Value / 8) / 2), ((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), ((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimW_U.Value / 8, True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("BoltPlacement") = Geom3D
            End If
            If DimW_U.Value / 8 > 0 Then
                Origin = New Vector(DimW_U.Value / 2, (DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value), DimL_LU.Value * 1.15 + DimL_LU.Value * 4 + (DimL_LU.Value / 3) / 2 - (DimL_LU.Value / 8) / 2 - DimL_LU.Value)
                ' A rotation of pi about Z flips local X and Y, so this block extrudes toward -X
                ' from +DimW_U/2 and lies inside the span. This matches the +X extrusion of the
                ' blocks at -DimW_U/2. The profile is symmetric, so the Y flip doesn't move it.
                EulerAngle = New Vector(0, 0, Math.PI)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, ((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, ((DimH_U.Value / 8) / 2), ((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), ((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimW_U.Value / 8, True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("BoltPlacement2") = Geom3D
            End If
            If DimW_U.Value / 8 > 0 Then
                ' Same as BoltPlacement2 but at the lower Y value, without DimH_U added.
                Origin = New Vector(DimW_U.Value / 2, (DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value), DimL_LU.Value * 1.15 + DimL_LU.Value * 4 + (DimL_LU.Value / 3) / 2 - (DimL_LU.Value / 8) / 2 - DimL_LU.Value)
                EulerAngle = New Vector(0, 0, Math.PI)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, ((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, ((DimH_U.Value / 8) / 2), ((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), ((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimW_U.Value / 8, True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("BoltPlacement3") = Geom3D
            End If
            If DimW_U.Value / 8 > 0 Then
                ' Fourth corner, on the -X side at the upper Y value. It has no rotation, so it
                ' extrudes toward +X like BoltPlacement.
                Origin = New Vector(-DimW_U.Value / 2, (DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value), DimL_LU.Value * 1.15 + DimL_LU.Value * 4 + (DimL_LU.Value / 3) / 2 - (DimL_LU.Value / 8) / 2 - DimL_LU.Value)
                EulerAngle = New Vector(0, 0, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, ((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, ((DimH_U.Value / 8) / 2), ((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), ((DimL_LU.Value / 8) / 2), False))
                PointsCover.Add(New Position(0, -((DimH_U.Value / 8) / 2), -((DimL_LU.Value / 8) / 2), False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimW_U.Value / 8, True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("BoltPlacement4") = Geom3D
            End If




            ' Four more blocks sit at X = ±DimPnlW/2, with Y at either DimPnlH or DimPnlH +
            ' DimPnlH2 and Z at 5.15 DimL_LU. Each is DimPnlH/1.5 long, DimPnlH/3 tall and
            ' DimL_LU/3 deep. The guard is the same as DimPnlH > 0.
            If DimPnlH.Value / 1.5 > 0 Then
                Origin = New Vector(DimPnlW.Value / 2, DimPnlH.Value, DimL_LU.Value * 1.15 + DimL_LU.Value * 4)
                ' pi about Y gives sinx = 1 and q = (0, 1, 0, 0), so elements 0 and 10 become -1
                ' and local X and Z flip. The profile is symmetric in Z so it is unchanged, and
                ' the extrusion runs toward -X, inward from +DimPnlW/2.
                EulerAngle = New Vector(0, Math.PI, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, ((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, ((DimPnlH.Value / 3) / 2), ((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), ((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimPnlH.Value / 1.5, True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("BoltPlacement5") = Geom3D
            End If
            If DimPnlH.Value / 1.5 > 0 Then
                ' Same as BoltPlacement5 but with Y raised by DimPnlH2. BoltPlacement7 and 8
                ' repeat the pair on the -X side.
                Origin = New Vector(DimPnlW.Value / 2, DimPnlH.Value + DimPnlH2.Value, DimL_LU.Value * 1.15 + DimL_LU.Value * 4)
                EulerAngle = New Vector(0, Math.PI, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, ((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, ((DimPnlH.Value / 3) / 2), ((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), ((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimPnlH.Value / 1.5, True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("BoltPlacement6") = Geom3D
            End If
            If DimPnlH.Value / 1.5 > 0 Then
                ' Blocks on the -X side have no rotation, so they extrude toward +X from
                ' -DimPnlW/2.
                Origin = New Vector(-(DimPnlW.Value / 2), DimPnlH.Value + DimPnlH2.Value, DimL_LU.Value * 1.15 + DimL_LU.Value * 4)
                EulerAngle = New Vector(0, 0, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, ((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, ((DimPnlH.Value / 3) / 2), ((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), ((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimPnlH.Value / 1.5, True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("BoltPlacement7") = Geom3D
            End If
            If DimPnlH.Value / 1.5 > 0 Then
                Origin = New Vector(-(DimPnlW.Value / 2), DimPnlH.Value, DimL_LU.Value * 1.15 + DimL_LU.Value * 4)
                EulerAngle = New Vector(0, 0, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, ((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, ((DimPnlH.Value / 3) / 2), ((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), ((DimL_LU.Value / 3) / 2), False))
                PointsCover.Add(New Position(0, -((DimPnlH.Value / 3) / 2), -((DimL_LU.Value / 3) / 2), False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimPnlH.Value / 1.5, True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("BoltPlacement8") = Geom3D
            End If

            ' Two hinge pins, each (DimPnlH2 + 2 DimPnlH)/8 long, at X = 1.05 DimPnlW / 1.95, just
            ' past half the lower box width. With the default inputs the length is 0.751586/8 ≈
            ' 0.0939 and X ≈ 0.2992, against a half width of 0.2918.
            If ((DimPnlH2.Value + DimPnlH.Value * 2) / 8) > 0 Then
                ' Y places the pin half its length below DimPnlH. Z is half of 1.15 DimL_LU, the
                ' middle of the lower box depth.
                Origin = New Vector(DimPnlW.Value * 1.05 / 1.95, DimPnlH.Value - ((DimPnlH2.Value + DimPnlH.Value * 2) / 8 / 2), DimL_LU.Value * 1.15 / 2)
                ' A quarter turn about Z swaps the cylinder's local X and Y directions before the
                ' shared frame is applied.
                EulerAngle = New Vector(0, 0, Math.PI / 2)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Creates a cylinder with a fixed size of 0.0075 and the computed length, on the
                ' occurrence's connection. Transform then moves it like the extruded parts.
                Geom3D = SymbolGeometryHelper.CreateCylinder(OccurrenceConnection, 0.0075,
                                                (DimPnlH2.Value + DimPnlH.Value * 2) / 8)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("Hinge") = Geom3D
            End If
            If ((DimPnlH2.Value + DimPnlH.Value * 2) / 8) > 0 Then
                ' Second pin, the same except Y is measured from DimPnlH + DimPnlH2 instead of
                ' DimPnlH, so the two pins are DimPnlH2 apart.
                Origin = New Vector(DimPnlW.Value * 1.05 / 1.95, (DimPnlH.Value + DimPnlH2.Value) - ((DimPnlH2.Value + DimPnlH.Value * 2) / 8 / 2), DimL_LU.Value * 1.15 / 2)
                EulerAngle = New Vector(0, 0, Math.PI / 2)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Geom3D = SymbolGeometryHelper.CreateCylinder(OccurrenceConnection, 0.0075,
                                                (DimPnlH2.Value + DimPnlH.Value * 2) / 8)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("Hinge2") = Geom3D
            End If

            ' The lower box spans the full width 1.05 DimPnlW centred on X = 0, a height of
            ' DimPnlH2 + 2 DimPnlH from Y = 0, and a depth of 1.15 DimL_LU from Z = 0. The
            ' defaults give about 0.5835 by 0.7516 by 0.0535.
            If DimPnlW.Value * 1.05 > 0 Then
                ' The X origin is minus half the width because the extrusion runs +X from the
                ' profile. The Y and Z origins are half the profile size because the profile is
                ' centred on its own origin.
                Origin = New Vector(-((DimPnlW.Value * 1.05) / 2), (DimPnlH2.Value + DimPnlH.Value * 2) / 2, DimL_LU.Value * 1.15 / 2)
                EulerAngle = New Vector(0, 0, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2, -(DimL_LU.Value * 1.15) / 2, False))
                PointsCover.Add(New Position(0, ((DimPnlH2.Value + DimPnlH.Value * 2) / 2), -(DimL_LU.Value * 1.15) / 2, False))
                PointsCover.Add(New Position(0, ((DimPnlH2.Value + DimPnlH.Value * 2) / 2), (DimL_LU.Value * 1.15) / 2, False))
                PointsCover.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2, (DimL_LU.Value * 1.15) / 2, False))
                PointsCover.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2, -(DimL_LU.Value * 1.15) / 2, False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimPnlW.Value * 1.05, True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("LoweBox") = Geom3D
            End If

            ' A second box behind the lower box, inset by DimPnlH/4 on every side in X and Y and 4
            ' DimL_LU deep, running from Z = 1.15 L to 5.15 L. The guard requires 1.05 DimPnlW to
            ' exceed DimPnlH/2.
            If (DimPnlW.Value * 1.05 - (DimPnlH.Value / 2)) > 0 Then
                Origin = New Vector(-((DimPnlW.Value * 1.05) / 2) + (DimPnlH.Value / 4), ((DimPnlH2.Value + DimPnlH.Value * 2) - (DimPnlH.Value / 2)) / 2 + (DimPnlH.Value / 4), DimL_LU.Value * 4 / 2 + DimL_LU.Value * 1.15)
                EulerAngle = New Vector(0, 0, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -((DimPnlH2.Value + DimPnlH.Value * 2) - (DimPnlH.Value / 2)) / 2, -(DimL_LU.Value * 4) / 2, False))
                PointsCover.Add(New Position(0, ((DimPnlH2.Value + DimPnlH.Value * 2) - (DimPnlH.Value / 2)) / 2, -(DimL_LU.Value * 4) / 2, False))
                PointsCover.Add(New Position(0, ((DimPnlH2.Value + DimPnlH.Value * 2) - (DimPnlH.Value / 2)) / 2, (DimL_LU.Value * 4) / 2, False))
                PointsCover.Add(New Position(0, -((DimPnlH2.Value + DimPnlH.Value * 2) - (DimPnlH.Value / 2)) / 2, (DimL_LU.Value * 4) / 2, False))
                PointsCover.Add(New Position(0, -((DimPnlH2.Value + DimPnlH.Value * 2) - (DimPnlH.Value / 2)) / 2, -(DimL_LU.Value * 4) / 2, False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimPnlW.Value * 1.05 - (DimPnlH.Value / 2), True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("LoweBox2") = Geom3D
            End If

            ' Terminal length is DimH_LU2, minus the lower box height, minus 1.5 DimH_U, plus
            ' DimPnlH/2.32. With the defaults that is 1.228344 - 0.751586 - 0.425196 + 0.067551 ≈
            ' 0.1191, so both terminals are built. A DimH_LU2 small enough to make the length zero
            ' or negative drops both.
            If (DimH_LU2.Value - (DimPnlH2.Value + DimPnlH.Value * 2) - (DimH_U.Value + DimH_U.Value / 2) + DimPnlH.Value / 2.32) > 0 Then
                ' The terminals sit at X = ±(1.05 DimPnlW/2 + DimPnlH/4)/4, about ±0.0827 with the
                ' defaults. They start DimPnlH/4 below the lower box's upper Y edge, at Z = 1.4L +
                ' 1.15L = 2.55 DimL_LU.
                Origin = New Vector(-(DimPnlW.Value * 1.05 / 2 + DimPnlH.Value / 4) / 4, DimPnlH2.Value + DimPnlH.Value * 2 - (DimPnlH.Value / 4), DimL_LU.Value * 3.5 / 2.5 + DimL_LU.Value * 1.15)
                EulerAngle = New Vector(0, 0, Math.PI / 2)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Creates a cylinder with a fixed size of 0.0445 and the length tested in the
                ' guard.
                Geom3D = SymbolGeometryHelper.CreateCylinder(OccurrenceConnection, 0.0445,
                                                DimH_LU2.Value - (DimPnlH2.Value + DimPnlH.Value * 2) - (DimH_U.Value + DimH_U.Value / 2) + DimPnlH.Value / 2.32)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("Terminal") = Geom3D
            End If

            If (DimH_LU2.Value - (DimPnlH2.Value + DimPnlH.Value * 2) - (DimH_U.Value + DimH_U.Value / 2) + DimPnlH.Value / 2.32) > 0 Then
                ' Mirror of Terminal with the X offset positive.
                Origin = New Vector((DimPnlW.Value * 1.05 / 2 + DimPnlH.Value / 4) / 4, DimPnlH2.Value + DimPnlH.Value * 2 - (DimPnlH.Value / 4), DimL_LU.Value * 3.5 / 2.5 + DimL_LU.Value * 1.15)
                EulerAngle = New Vector(0, 0, Math.PI / 2)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Geom3D = SymbolGeometryHelper.CreateCylinder(OccurrenceConnection, 0.0445,
                                                DimH_LU2.Value - (DimPnlH2.Value + DimPnlH.Value * 2) - (DimH_U.Value + DimH_U.Value / 2) + DimPnlH.Value / 2.32)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("Terminal2") = Geom3D
            End If

            ' The two upper boxes share a width of 7/8 DimW_U, centred on X = 0. Their height is
            ' 1.4 DimH_U, ending at DimH_LU2 in Y. They differ only in depth and Z position.
            If (DimW_U.Value - (DimW_U.Value / 8)) > (0) Then
                ' Z centre is 1.15L - L/2 - L/8 = 0.525 DimL_LU with a depth of L/2, so this box
                ' spans 0.275 L to 0.775 L.
                Origin = New Vector(-(DimW_U.Value - (DimW_U.Value / 8)) / 2, -((DimH_U.Value + DimH_U.Value / 2.5) / 2) + DimH_LU2.Value, -(DimL_LU.Value / 2) - (DimL_LU.Value / 8) + DimL_LU.Value * 1.15)
                EulerAngle = New Vector(0, 0, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -(DimH_U.Value + DimH_U.Value / 2.5) / 2, -(DimL_LU.Value / 2) / 2, False))
                PointsCover.Add(New Position(0, ((DimH_U.Value + DimH_U.Value / 2.5) / 2), -(DimL_LU.Value / 2) / 2, False))
                PointsCover.Add(New Position(0, ((DimH_U.Value + DimH_U.Value / 2.5) / 2), (DimL_LU.Value / 2) / 2, False))
                PointsCover.Add(New Position(0, -(DimH_U.Value + DimH_U.Value / 2.5) / 2, (DimL_LU.Value / 2) / 2, False))
                PointsCover.Add(New Position(0, -(DimH_U.Value + DimH_U.Value / 2.5) / 2, -(DimL_LU.Value / 2) / 2, False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimW_U.Value - (DimW_U.Value / 8), True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("UpperBox") = Geom3D
            End If

            If (DimW_U.Value - (DimW_U.Value / 8)) > (0) Then
                ' Z centre is 1.4 L + 1.15 L = 2.55 DimL_LU with a depth of 3.5 L, so this box
                ' spans 0.8 L to 4.3 L.
                Origin = New Vector(-(DimW_U.Value - (DimW_U.Value / 8)) / 2, -((DimH_U.Value + DimH_U.Value / 2.5) / 2) + DimH_LU2.Value, (DimL_LU.Value * 3.5 / 2.5) + DimL_LU.Value * 1.15)
                EulerAngle = New Vector(0, 0, 0)

                matrix = GetTransformationMatrix(Origin, EulerAngle)
                matrix = matrix2 * matrix

                SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim PointsCover As Collection(Of Position)
                PointsCover = New Collection(Of Position)
                PointsCover.Add(New Position(0, -(DimH_U.Value + DimH_U.Value / 2.5) / 2, -(DimL_LU.Value * 3.5) / 2, False))
                PointsCover.Add(New Position(0, ((DimH_U.Value + DimH_U.Value / 2.5) / 2), -(DimL_LU.Value * 3.5) / 2, False))
                PointsCover.Add(New Position(0, ((DimH_U.Value + DimH_U.Value / 2.5) / 2), (DimL_LU.Value * 3.5 / 2), False))
                PointsCover.Add(New Position(0, -(DimH_U.Value + DimH_U.Value / 2.5) / 2, (DimL_LU.Value * 3.5 / 2), False))
                PointsCover.Add(New Position(0, -(DimH_U.Value + DimH_U.Value / 2.5) / 2, -(DimL_LU.Value * 3.5) / 2, False))

                Geom3D = New Projection3d(New LineString3d(PointsCover), New Vector(1, 0, 0),
                                                DimW_U.Value - (DimW_U.Value / 8), True)

                Geom3D.Transform(matrix)


                SimplePhysical.Outputs("UpperBox2") = Geom3D
            End If


            Origin = New Vector(0, -(DimL_LU.Value * 4) - (DimL_LU.Value * 1.15) - (DimL_LU.Value / 3) / 2, -(((DimPnlH2.Value / 2) + DimPnlH.Value)))
            EulerAngle = New Vector(3 / 2 * Math.PI, Math.PI, 0)

            matrix2 = GetTransformationMatrix(Origin, EulerAngle)

            Origin = New Vector(0, -(DimL_LU.Value * 4) - (DimL_LU.Value * 1.15) - (DimL_LU.Value / 3) / 2, -(((DimPnlH2.Value / 2) + DimPnlH.Value)))
            EulerAngle = New Vector(3 / 2 * Math.PI, Math.PI, 0)

            matrix2 = GetTransformationMatrix(Origin, EulerAngle)

            Origin = New Vector(0, -(DimL_LU.Value * 4) - (DimL_LU.Value * 1.15) - (DimL_LU.Value / 3) / 2, -(((DimPnlH2.Value / 2) + DimPnlH.Value)))
            EulerAngle = New Vector(3 / 2 * Math.PI, Math.PI, 0)

            matrix2 = GetTransformationMatrix(Origin, EulerAngle)

            Origin = New Vector(0, -(DimL_LU.Value * 4) - (DimL_LU.Value * 1.15) - (DimL_LU.Value / 3) / 2, -(((DimPnlH2.Value / 2) + DimPnlH.Value)))
            EulerAngle = New Vector(3 / 2 * Math.PI, Math.PI, 0)

            matrix2 = GetTransformationMatrix(Origin, EulerAngle)

            Origin = New Vector(0, -(DimL_LU.Value * 4) - (DimL_LU.Value * 1.15) - (DimL_LU.Value / 3) / 2, -(((DimPnlH2.Value / 2) + DimPnlH.Value)))
            EulerAngle = New Vector(3 / 2 * Math.PI, Math.PI, 0)

            matrix2 = GetTransformationMatrix(Origin, EulerAngle)

            Origin = New Vector(0, -(DimL_LU.Value * 4) - (DimL_LU.Value * 1.15) - (DimL_LU.Value / 3) / 2, -(((DimPnlH2.Value / 2) + DimPnlH.Value)))
            EulerAngle = New Vector(3 / 2 * Math.PI, Math.PI, 0)

            matrix2 = GetTransformationMatrix(Origin, EulerAngle)

        Catch ex As Exception
            ' Throw with no operand rethrows the caught exception with its original stack trace,
            ' so the handler only passes errors on.
            Throw
        End Try
    End Sub
#End Region
#Region "Evaluate Assembly"

    ''' <summary>
    ''' Creates parts and sets catalog parameters
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' The _equipment assignment must come first, because both cable port methods read
        ' _equipment for the part number and placement matrix. If the occurrence is not Equipment,
        ' CType throws, and the error is rethrown below.
        Try
            ' Set the wrapper for the equipment instance.
            _equipment = CType(Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            '' DatumPoint1
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' Each output follows the same pattern. It is skipped when the user has deleted
                ' it, created when it has no object yet, and otherwise re-evaluated unless the
                ' user controls it.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    ' A user-controlled datum keeps its current position; only a system-controlled
                    ' one is moved back to the origin.
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' CanDeleteIndependently is computed from the output as it stands after creation
                ' or re-evaluation, so it is true exactly when the user controls that output.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ''CablePort1
            If Not CablePort1.HasBeenDeletedByUser Then
                ' Same create-or-evaluate pattern as the datum. Creating the port also places it,
                ' because CreateCablePort1 calls EvaluateCablePort1.
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If


            ' Runs last, once both outputs are created or updated, and passes the occurrence to
            ' this class's own ICustomWeightCG implementation.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region
#Region "DistributionPortCreate-Evaluate"
    ''' <summary>
    ''' Builds cable port 1 from the part number, index 1 and _equipment. It then places the port
    ''' through EvaluateCablePort1, so a new port starts where later evaluations put it.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim distPort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        distPort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = distPort
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function
    ''' <summary>
    ''' Location of the port has been set relative to the
    ''' Occurrence in the Part via Evaluate
    ''' </summary>
    ''' <param name="businessObject"></param>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)

        ' The cast relies on the output being a CablePort, which holds for objects made by
        ' CreateCablePort1.
        Dim distPort As CablePort = CType(businessObject, CablePort)
        distPort.PortConstraint.PortPlacementType = PortPlacementType.RelativeToDrivingItem
        ' The local port point is -DimGenA1 in Y and, in Z, DimH_LU2 less half the lower box
        ' height. The defaults give (0, -0.1016, 1.228344 - 0.375793) = (0, -0.1016, 0.852551),
        ' with no matrix2 involved.
        Dim Origin As New Vector(0, -DimGenA1.Value, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2 + DimH_LU2.Value)
        ' pi/2 about Y: the sine and cosine of pi/4 give q = (0, 0.7071, 0, 0.7071). Elements 0 to
        ' 2 of the local matrix then become (0, 0, -1), which turns local X onto -Z.
        Dim EulerAngle As New Vector(0, Math.PI / 2, 0)
        ' Composing with the equipment's matrix turns the local placement into model coordinates,
        ' so the port follows the equipment when it moves or rotates. The CType is needed because
        ' GetTransformationMatrix returns Object.
        Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(Origin, EulerAngle), Matrix4X4)
        distPort.Location = matrix.Origin
        ' The port normal is the X axis of the composed matrix.
        distPort.NormalVector = matrix.XAxis
    End Sub
#End Region

#Region "CreateDatumPoint-Evaluate"
    ''' <summary>
    ''' Creates the datum shape on the Physical aspect at the local origin with no axis direction.
    ''' It then positions the shape through EvaluateDatumPoint1, the same step every later
    ''' evaluation runs.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim datumLocation As New Position(0, 0, 0)
        Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", Ingr.SP3D.Common.Middle.AspectID.Physical, AxisDirection.Undefined, datumLocation, False)
        Dim businessObject As BusinessObject = datumShape
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Location of the datum has been set relative to the
    ''' Occurrence in the Part via Evaluate
    ''' </summary>
    ''' <param name="businessObject"></param>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        Dim datumShape As GenericShape = CType(businessObject, GenericShape)

        ' The datum position is always the occurrence's own origin, set relative to the equipment
        ' by the inherited call below.
        Dim datumPosition As New Position(0, 0, 0)

        ' Use inherited method to set the position of the datum
        SetChildPositonRelativeToParent(datumShape, datumPosition)

    End Sub
#End Region


#Region "Supporting Symbol Functions"

    ''' <summary>
    ''' Thin wrapper over Math.Atan that returns an angle in radians from -pi/2 to pi/2.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function


#End Region

#Region "Weight and CG"
    ''' <summary>
    ''' Evaluates the WeightAndCG values for a symbol member occurrence
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) _
        Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region
#Region "Pipe Ports"
    ''' <summary>
    ''' Plain holder that copies a PipePortDef's fields into public members, each set once in the
    ''' constructor.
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

        Public Sub New(pipePortDef As PipePortDef)
            With pipePortDef
                EndPractice = .EndPractice
                EndPreparation = .EndPreparation
                EndStandard = .EndStandard
                FlangeOrHubOutsideDiameter = .FlangeOrHubOutsideDiameter
                FlangeOrHubThickness = .FlangeOrHubThickness
                FlangeOrMechanicalGrooveWidth = .FlangeOrMechanicalGrooveWidth
                FlangeProjectionOrSocketOffset = .FlangeProjectionOrSocketOffset
                ' TerminationClass 5 is the only case in which FlangeProjection and SeatingDepth
                ' take values from the definition; for any other class both are zero.
                ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are copied
                ' unchanged either way.
                If .TerminationClass = 5 Then
                    FlangeProjection = .FlangeProjectionOrSocketOffset
                    SeatingDepth = .SeatingOrGrooveOrSocketDepth
                Else
                    FlangeProjection = 0
                    SeatingDepth = 0
                End If
                FlowDirection = pipePortDef.FlowDirection
                ID = .Id
                LinerThicknessAtFaceOfFlange = .LinerThicknessAtFaceOfFlange
                LinerThicknessAtInsideDiameter = .LinerThicknessAtInsideDiameter
                ' The NPD is split into its size and its units string.
                NPD = .NPD.Size
                NPDUnitType = .NPD.Units
                PipingInsideDiameter = .PipingInsideDiameter
                PipingOutsideDiameter = .PipingOutsideDiameter
                PipingPointBasis = .PipingPointBasis
                PortIndex = .PortIndex
                PressureRating = .PressureRating
                RaisedFaceOrSocketDiameter = .RaisedFaceOrSocketDiameter
                RatingPractice = .RatingPractice
                ReinforcedWallThickness = .ReinforcedWallThickness
                SchedulePractice = .SchedulePractice
                ScheduleThickness = .ScheduleThickness
                SeatingOrGrooveOrSocketDepth = .SeatingOrGrooveOrSocketDepth
                TerminationClass = .TerminationClass
                TerminationSubClass = .TerminationSubClass
                WallThicknessOrGrooveSetback = .WallThicknessOrGrooveSetback

            End With
        End Sub
    End Class


#End Region


End Class
