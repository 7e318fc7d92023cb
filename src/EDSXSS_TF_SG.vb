' Builds the 3D symbol for a piece of equipment from catalog dimensions. ConstructOutputs draws
' the Physical aspect as cylinders and extruded polygon profiles, and EvaluateAssembly keeps three
' assembly outputs: a datum point and two cable ports. Every solid and both ports are placed with
' GetTransformationMatrix, which turns a translation and Euler angles into a 4×4 matrix. Solids
' are built at the origin and then moved, while ports combine the equipment's own matrix with the
' local one. EvaluateAssembly must store the occurrence in _equipment before any port is created
' or evaluated. Several solids are skipped when the dimension that sizes them is not positive.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' The set of outputs actually produced varies, because ConstructOutputs omits any guarded solid
''' whose driving dimension is zero or negative.
''' </summary>
<VariableOutputs()>
<CacheOption(CacheOptionType.Cached)>
<SymbolVersion("1.0.0.0")>
Public Class EDSXSS_TF_SG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    ''' <summary>
    ''' Set at the start of EvaluateAssembly from Occurrence. The cable-port Create and Evaluate
    ''' methods read its Part.PartNumber and Matrix, so they must not run before that assignment.
    ''' </summary>
    Private _equipment As Equipment

#Region "Parameters"

    'Input Catalog Part
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart

    'SimplePhysical WithSG
    <InputDouble(2, "DimB", "B", 0.129286)> Public DimB As InputDouble
    ''' <summary>
    ''' BHDia/2 is the radius of both BoltHole cylinders. BHGap1/2 and BHGap2/2 are their Y and Z
    ''' offsets, negated for the second hole; with the defaults the holes sit at (0, ±0.033401,
    ''' ±0.074676).
    ''' </summary>
    <InputDouble(3, "DimBHDia", "Bolt Hole Diameter", 0.008636)> Public DimBHDia As InputDouble
    <InputDouble(4, "DimBHGap1", "Bolt Hole Gap 1", 0.066802)> Public DimBHGap1 As InputDouble
    <InputDouble(5, "DimBHGap2", "Bolt Hole Gap 2", 0.149352)> Public DimBHGap2 As InputDouble
    ''' <summary>
    ''' C sets the Y width of the enclosure and cover profiles (±C/2) and many Y offsets as
    ''' fractions, such as the nuts at ±0.4·C. ExtrudedSolid2 is only drawn when C is positive.
    ''' </summary>
    <InputDouble(6, "DimC", "C", 0.0889)> Public DimC As InputDouble
    ''' <summary>
    ''' D is the overall reach along −X: ExtrudedSolid1 starts at x = −D, and Switch1 is drawn only
    ''' when D exceeds G + 0.03 (defaults: 0.13335 − 0.107724 = 0.025626).
    ''' </summary>
    <InputDouble(7, "DimD", "D", 0.13335)> Public DimD As InputDouble
    ''' <summary>
    ''' E is Hub1's length and the Z height of MountPlate1; Hub1 is skipped when E is not positive.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.020574)> Public DimE As InputDouble
    ''' <summary>
    ''' F is the radius of both hubs and their offset along −X, and also the X coordinate of both
    ''' cable ports.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.01905)> Public DimF As InputDouble
    ''' <summary>
    ''' G is the enclosure depth along −X; the cover, the nuts and ExtrudedSolid2 are placed just
    ''' beyond x = −G.
    ''' </summary>
    <InputDouble(10, "DimG", "G", 0.077724)> Public DimG As InputDouble
    ''' <summary>
    ''' H gates four solids: both bolt holes, where it is the length, and both mount plates, where
    ''' it is the projection depth.
    ''' </summary>
    <InputDouble(11, "DimH", "H", 0.011938)> Public DimH As InputDouble
    ''' <summary>
    ''' ThruFeed spans both hub ends. Hub2 and MountPlate2 use L = ThruFeed − (B + E); with the
    ''' defaults L = 0.172212 − 0.14986 = 0.022352.
    ''' </summary>
    <InputDouble(12, "DimThruFeed", "Thru Feed", 0.172212)> Public DimThruFeed As InputDouble

    'Outputs
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.ControlledByUser)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Kept by EvaluateAssembly through CreateCablePort1 and EvaluateCablePort1, and placed at the
    ''' same point as the Hub1 cylinder.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Default)>
    Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' Counterpart of port 1, placed at the Hub2 point with the opposite normal.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Default)>
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs stores each solid here under a fixed name such as BoltHole1 or Nut4; which
    ''' names appear depends on the guards.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", 1)> Public SimplePhysical As AspectDefinition

#End Region
    ''' <summary>
    ''' Builds a rotation quaternion (w, x, y, z) from half of each Euler angle and expands it into
    ''' entries 0–10. The translation goes into entries 12–14 and 1 into entry 15. With no As clause
    ''' the result travels as Object, and callers convert it to Matrix4X4. Zero angles give w = 1, x
    ''' = y = z = 0 and no rotation. The angles (0, 0, π) give w = x = y = 0 and z = 1, so entries 0
    ''' and 5 are −1 and entry 10 is 1: a half turn about Z.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        Dim siny As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosy As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinz As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosz As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinx As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosx As Double = Math.Cos(eulerAngles.X / 2)
        Dim cosy_cosz As Double = cosy * cosz
        Dim siny_sinz As Double = siny * sinz

        ' Quaternion of the combined X, Y and Z rotation; for (0, π/2, 0) it comes out as x = z =
        ' 0 and y = w = √2/2.
        Dim x As Double = sinx * cosy_cosz - cosx * siny_sinz
        Dim y As Double = cosx * siny * cosz + sinx * cosy * sinz
        Dim z As Double = cosx * cosy * sinz - sinx * siny * cosz
        Dim w As Double = cosx * cosy_cosz + sinx * siny_sinz

        Dim matrix As New Matrix4X4
        ' For (0, π/2, 0) these entries give 0 → 0, 2 → −1, 5 → 1, 8 → 1 and 10 → 0. For (0, 0,
        ' π/2) they give 1 → 1, 4 → −1, and 0 and 5 both → 0.
        matrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        matrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        matrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        matrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        matrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        matrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        matrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        matrix.SetIndexValue(11, 0)
        ' The translation is applied after the rotation. The cover, for example, is extruded 0.01
        ' along +X, turned by π about Z into x ∈ [−0.01, 0], then shifted by −G to [−G − 0.01,
        ' −G].
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)
        GetTransformationMatrix = matrix
    End Function

    ''' <summary>
    ''' Draws the solids of the Physical aspect block by block. Each block resets the helper's
    ''' active matrix and builds either a cylinder or a closed YZ-plane polyline extruded along +X.
    ''' It then moves the result by occTransformation * GetTransformationMatrix(...) and stores it
    ''' under a fixed output name. Guarded blocks are skipped when their sizing dimension is not
    ''' positive.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        ' One helper serves every cylinder; its active matrix is reset before each use, so each
        ' shape is made at the origin.
        Dim _SymbolGeometryHelper As New SymbolGeometryHelper
        Try
            ' Parameters                   

            Dim transformation As New Matrix4X4 ' Total transformation matrix for the sub-part
            Dim occTransformation As New Matrix4X4 'Transformation matrix for the entire occurance
            Dim translation As New Vector(0.0, 0.0, 0.0) ' Translation vector for sub-part
            Dim rotations As New Vector(0.0, 0.0, 0.0) ' Rotation vector for sub-part
            Dim oLinearPositionCollection As Collection(Of Position)
            Dim profilePath As ICurve
            Dim vec1 As Vector
            Dim projection As Geometry3d
            ' Zero translation and rotation give the identity matrix, so multiplying by
            ' occTransformation leaves each sub-part matrix unchanged.
            occTransformation = GetTransformationMatrix(translation, rotations)

            'Creating SimplePhysical WithSG

            'Cylinder BoltHole 1
            If DimH.Value > 0 Then
                ' The bolt holes sit on a diagonal: (+Gap1/2, +Gap2/2) here, and both components
                ' negated for BoltHole2.
                translation = New Vector(0, DimBHGap1.Value / 2, DimBHGap2.Value / 2)
                ' Half turn about Z, used by most blocks; on these Y-symmetric profiles it mainly
                ' flips the +X extrusion toward −X.
                rotations = New Vector(0, 0, Math.PI)
                transformation = GetTransformationMatrix(translation, rotations)
                transformation = occTransformation * transformation
                _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
                ' The radius is half of BHDia and the length is H, which are 0.004318 and 0.011938
                ' with the defaults.
                Dim geom3d = _SymbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimBHDia.Value / 2), DimH.Value)
                ' The cylinder was built at the origin under the reset active matrix and is only
                ' placed here.
                geom3d.Transform(transformation)
                SimplePhysical.Outputs("BoltHole1") = geom3d
            End If

            'Cylinder BoltHole 2
            If DimH.Value > 0 Then
                translation = New Vector(0, -DimBHGap1.Value / 2, -DimBHGap2.Value / 2)
                rotations = New Vector(0, 0, Math.PI)
                transformation = GetTransformationMatrix(translation, rotations)
                transformation = occTransformation * transformation
                _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
                Dim geom3d = _SymbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimBHDia.Value / 2), DimH.Value)
                geom3d.Transform(transformation)
                SimplePhysical.Outputs("BoltHole2") = geom3d
            End If

            'ProjectedVolume 1
            If (DimG.Value > 0) Then
                translation = New Vector(0, 0, 0)
                rotations = New Vector(0, 0, Math.PI)
                transformation = GetTransformationMatrix(translation, rotations)
                transformation = occTransformation * transformation
                _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
                oLinearPositionCollection = New Collection(Of Position)()
                ' Closed rectangle in the YZ plane, C wide in Y and B tall in Z; the fifth point
                ' repeats the first so the profile closes.
                oLinearPositionCollection.Add(New Position(0.0, (-DimC.Value / 2), (-DimB.Value / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (DimC.Value / 2), (-DimB.Value / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (DimC.Value / 2), (DimB.Value / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (-DimC.Value / 2), (DimB.Value / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (-DimC.Value / 2), (-DimB.Value / 2), False))

                ' Create the path connecting the given curves list
                profilePath = New LineString3d(oLinearPositionCollection)
                ' Define Vector along which to project the path
                vec1 = New Vector(1, 0, 0)

                ' Extruded G along +X, then given the half turn, so the enclosure occupies x ∈
                ' [−G, 0] (defaults: −0.077724 to 0).
                projection = New Projection3d(profilePath, vec1, DimG.Value, True)

                projection.Transform(transformation)
                SimplePhysical.Outputs("Enclosure1") = projection
            End If

            'ProjectedVolume 2
            translation = New Vector(-DimG.Value, 0, 0)
            ' Same rectangle as the enclosure, shifted to x = −G; after the half turn the
            ' 0.01-deep cover fills [−G − 0.01, −G], directly behind the enclosure.
            rotations = New Vector(0, 0, Math.PI)
            transformation = GetTransformationMatrix(translation, rotations)
            transformation = occTransformation * transformation
            _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
            oLinearPositionCollection = New Collection(Of Position)()
            oLinearPositionCollection.Add(New Position(0.0, (-DimC.Value / 2), (-DimB.Value / 2), False))
            oLinearPositionCollection.Add(New Position(0.0, (DimC.Value / 2), (-DimB.Value / 2), False))
            oLinearPositionCollection.Add(New Position(0.0, (DimC.Value / 2), (DimB.Value / 2), False))
            oLinearPositionCollection.Add(New Position(0.0, (-DimC.Value / 2), (DimB.Value / 2), False))
            oLinearPositionCollection.Add(New Position(0.0, (-DimC.Value / 2), (-DimB.Value / 2), False))
            ' Create the path connecting the given curves list
            profilePath = New LineString3d(oLinearPositionCollection)
            ' Define Vector along which to project the path
            vec1 = New Vector(1, 0, 0)

            ' Fixed depth of 0.01 that does not depend on any input. The G + 0.01 offsets of
            ' ExtrudedSolid2 and the nuts line up with its back face.
            projection = New Projection3d(profilePath, vec1, 0.01, True)

            projection.Transform(transformation)
            SimplePhysical.Outputs("EnclosureCover1") = projection

            'ProjectedVolume 3
            translation = New Vector(-DimD.Value, -DimC.Value * 0.4, 0)
            ' The quarter turn about Z maps profile +Y to −X and the +X extrusion to +Y. This
            ' plate is therefore 0.005 thick in Y, starting at y = −0.4·C.
            rotations = New Vector(0, 0, Math.PI / 2)
            transformation = GetTransformationMatrix(translation, rotations)
            transformation = occTransformation * transformation
            _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
            oLinearPositionCollection = New Collection(Of Position)()
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-DimB.Value * 0.1)))
            ' Trapezoid that is 0.2·B wide at y = 0 and 0.5·B wide at y = −(D − G − 0.03). After
            ' the quarter turn and the −D shift it spans x from −D to −(G + 0.03), which is
            ' −0.13335 to −0.107724 with the defaults.
            oLinearPositionCollection.Add(New Position(0.0, -(DimD.Value - (DimG.Value + 0.03)), (-DimB.Value * 0.25)))
            oLinearPositionCollection.Add(New Position(0.0, -(DimD.Value - (DimG.Value + 0.03)), (DimB.Value * 0.25)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (DimB.Value * 0.1)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-DimB.Value * 0.1)))
            ' Create the path connecting the given curves list
            profilePath = New LineString3d(oLinearPositionCollection)
            ' Define Vector along which to project the path
            vec1 = New Vector(1, 0, 0)

            projection = New Projection3d(profilePath, vec1, 0.005, True)

            projection.Transform(transformation)
            SimplePhysical.Outputs("ExtrudedSolid1") = projection


            'ProjectedVolume 4
            If (DimC.Value * 0.8) > 0 Then
                ' Shifted 0.01 past the enclosure, which puts it on the back face of the cover.
                translation = New Vector(-DimG.Value - 0.01, -DimC.Value * 0.4, 0)
                rotations = New Vector(0, 0, Math.PI / 2)
                transformation = GetTransformationMatrix(translation, rotations)
                transformation = occTransformation * transformation
                _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
                oLinearPositionCollection = New Collection(Of Position)()
                ' Profile 0.02 deep in Y, which becomes x ∈ [−G − 0.03, −G − 0.01] after the
                ' quarter turn. Its Z half-width narrows from 0.35·B at y = 0 to 0.25·B at y =
                ' 0.02.
                oLinearPositionCollection.Add(New Position(0.0, 0.0, (-DimB.Value * 0.35)))
                oLinearPositionCollection.Add(New Position(0.0, 0.02, (-DimB.Value * 0.25)))
                oLinearPositionCollection.Add(New Position(0.0, 0.02, (DimB.Value * 0.25)))
                oLinearPositionCollection.Add(New Position(0.0, 0.0, (DimB.Value * 0.35)))
                oLinearPositionCollection.Add(New Position(0.0, 0.0, (-DimB.Value * 0.35)))
                ' Create the path connecting the given curves list
                profilePath = New LineString3d(oLinearPositionCollection)
                ' Define Vector along which to project the path
                vec1 = New Vector(1, 0, 0)

                ' The depth of 0.8·C starts at y = −0.4·C, so the piece is centred on Y = 0; with
                ' the default C it runs from −0.03556 to 0.03556.
                projection = New Projection3d(profilePath, vec1, DimC.Value * 0.8, True)
                projection.Transform(transformation)
                SimplePhysical.Outputs("ExtrudedSolid2") = projection
            End If

            'cylinder for hole
            translation = New Vector(-DimD.Value * 0.95, -DimC.Value * 0.4, 0)
            ' Uses the same quarter turn and y = −0.4·C as ExtrudedSolid1, with x at −0.95·D
            ' (defaults: −0.1266825), so the cylinder sits on that plate near its −D end.
            rotations = New Vector(0, 0, Math.PI / 2)
            transformation = GetTransformationMatrix(translation, rotations)
            transformation = occTransformation * transformation
            _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
            ' Fixed radius 0.004 and length 0.005, equal to ExtrudedSolid1's thickness and not
            ' scaled by any input.
            Dim holeCylinder As Geometry3d = _SymbolGeometryHelper.CreateCylinder(OccurrenceConnection, 0.004, 0.005)

            holeCylinder.Transform(transformation)

            SimplePhysical.Outputs("Hole1") = holeCylinder

            'Cylinder Hub1
            If (DimE.Value > 0) Then
                ' Hub1 is placed at x = −F and z = B/2 + E, the same point CablePort1 uses; with
                ' the defaults z = 0.064643 + 0.020574 = 0.085217.
                translation = New Vector(-DimF.Value, 0, (DimB.Value / 2 + DimE.Value))
                rotations = New Vector(0, Math.PI / 2, 0)
                transformation = GetTransformationMatrix(translation, rotations)
                transformation = occTransformation * transformation
                _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
                ' (F·2)/2 reduces to F, so the radius equals the −X offset; the length is E.
                Dim geom3d = _SymbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimF.Value * 2) / 2), DimE.Value)
                geom3d.Transform(transformation)
                SimplePhysical.Outputs("Hub1") = geom3d
            End If


            'Cylinder Hub2
            If (DimThruFeed.Value - (DimB.Value + DimE.Value)) > 0 Then
                ' Hub2 is skipped unless L = ThruFeed − (B + E) is positive. It is placed at z =
                ' B/2 + E − ThruFeed, the CablePort2 point, which is −0.086995 with the defaults,
                ' and L = 0.022352 is its length. The negative Y rotation mirrors Hub1's.
                translation = New Vector(-DimF.Value, 0, ((DimB.Value / 2 + DimE.Value) - DimThruFeed.Value))
                rotations = New Vector(0, -(Math.PI / 2), 0)
                transformation = GetTransformationMatrix(translation, rotations)
                transformation = occTransformation * transformation
                _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
                Dim geom3d = _SymbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimF.Value * 2) / 2), (DimThruFeed.Value - (DimB.Value + DimE.Value)))
                geom3d.Transform(transformation)
                SimplePhysical.Outputs("Hub2") = geom3d
            End If

            'ProjectedVolume MountPlate1

            If DimH.Value > 0 Then
                ' Centred at y = C/4 and z = (E + B)/2 with a profile of ±C/4 by ±E/2. The plate
                ' therefore covers y ∈ [0, C/2] and z ∈ [B/2, B/2 + E], the same Z band as Hub1.
                translation = New Vector(0, DimC.Value / 4, ((DimE.Value + DimB.Value) / 2))
                rotations = New Vector(0, 0, Math.PI)
                transformation = GetTransformationMatrix(translation, rotations)
                transformation = occTransformation * transformation
                _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
                oLinearPositionCollection = New Collection(Of Position)()
                oLinearPositionCollection.Add(New Position(0.0, (-(DimC.Value / 2) / 2), (-DimE.Value / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (DimC.Value / 2 / 2), (-DimE.Value / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (DimC.Value / 2 / 2), (DimE.Value / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (-(DimC.Value / 2) / 2), (DimE.Value / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (-(DimC.Value / 2) / 2), (-DimE.Value / 2), False))

                ' Create the path connecting the given curves list
                profilePath = New LineString3d(oLinearPositionCollection)
                ' Define Vector along which to project the path
                vec1 = New Vector(1, 0, 0)

                ' Extruded H along +X and then given the half turn, giving x ∈ [−H, 0].
                projection = New Projection3d(profilePath, vec1, DimH.Value, True)

                projection.Transform(transformation)
                SimplePhysical.Outputs("MountPlate1") = projection
            End If


            'ProjectedVolume MountPlate2
            If DimH.Value > 0 Then
                ' Centred at z = −L/2 − B/2 with a half-height of L/2, so the plate covers z ∈
                ' [−B/2 − L, −B/2], matching Hub2's band, and y ∈ [−C/2, 0]. Only H is tested
                ' here, while the Z size comes from L.
                translation = New Vector(0, -DimC.Value / 4, (-((DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2) - DimB.Value / 2))
                rotations = New Vector(0, 0, Math.PI)
                transformation = GetTransformationMatrix(translation, rotations)
                transformation = occTransformation * transformation
                _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
                oLinearPositionCollection = New Collection(Of Position)()
                oLinearPositionCollection.Add(New Position(0.0, (-(DimC.Value / 2) / 2), (-(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (DimC.Value / 2 / 2), (-(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (DimC.Value / 2 / 2), ((DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (-(DimC.Value / 2) / 2), ((DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2), False))
                oLinearPositionCollection.Add(New Position(0.0, (-(DimC.Value / 2) / 2), (-(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2), False))

                ' Create the path connecting the given curves list
                profilePath = New LineString3d(oLinearPositionCollection)
                ' Define Vector along which to project the path
                vec1 = New Vector(1, 0, 0)

                projection = New Projection3d(profilePath, vec1, DimH.Value, True)

                projection.Transform(transformation)
                SimplePhysical.Outputs("MountPlate2") = projection
            End If


            'hexagon for Nut1
            translation = New Vector(-(DimG.Value + 0.01), (DimC.Value * 0.4), (DimB.Value * 0.42))
            ' The four nuts sit at y = ±0.4·C and z = ±0.42·B on the back of the cover at x = −(G
            ' + 0.01). The half turn sends their 0.005 extrusion further toward −X.
            rotations = New Vector(0, 0, Math.PI)
            transformation = GetTransformationMatrix(translation, rotations)
            transformation = occTransformation * transformation
            _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)

            oLinearPositionCollection = New Collection(Of Position)()
            ' Regular hexagon with circumradius 0.006. The side vertices at y = ±sin(π/3)·0.006 ≈
            ' ±0.005196 and z = ±0.003 also lie 0.006 from the centre.
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-0.006)))
            oLinearPositionCollection.Add(New Position(0.0, (-Math.Sin(Math.PI / 3) * 0.006), (-0.003)))
            oLinearPositionCollection.Add(New Position(0.0, (-Math.Sin(Math.PI / 3) * 0.006), (0.003)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (0.006)))
            oLinearPositionCollection.Add(New Position(0.0, (Math.Sin(Math.PI / 3) * 0.006), (0.003)))
            oLinearPositionCollection.Add(New Position(0.0, (Math.Sin(Math.PI / 3) * 0.006), (-0.003)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-0.006)))
            ' Create the path connecting the given curves list
            profilePath = New LineString3d(oLinearPositionCollection)
            ' Define Vector along which to project the path
            vec1 = New Vector(1, 0, 0)
            ' Nut thickness of 0.005 along the extrusion.
            projection = New Projection3d(profilePath, vec1, (0.01 / 2), True)

            projection.Transform(transformation)

            SimplePhysical.Outputs("Nut1") = projection

            'hexagon for Nut2
            translation = New Vector(-(DimG.Value + 0.01), (-DimC.Value * 0.4), (DimB.Value * 0.42))
            ' Nut2 is Nut1 with Y negated.
            rotations = New Vector(0, 0, Math.PI)
            transformation = GetTransformationMatrix(translation, rotations)
            transformation = occTransformation * transformation
            _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
            oLinearPositionCollection = New Collection(Of Position)()
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-0.006)))
            oLinearPositionCollection.Add(New Position(0.0, (-Math.Sin(Math.PI / 3) * 0.006), (-0.003)))
            oLinearPositionCollection.Add(New Position(0.0, (-Math.Sin(Math.PI / 3) * 0.006), (0.003)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (0.006)))
            oLinearPositionCollection.Add(New Position(0.0, (Math.Sin(Math.PI / 3) * 0.006), (0.003)))
            oLinearPositionCollection.Add(New Position(0.0, (Math.Sin(Math.PI / 3) * 0.006), (-0.003)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-0.006)))
            ' Create the path connecting the given curves list
            profilePath = New LineString3d(oLinearPositionCollection)
            ' Define Vector along which to project the path
            vec1 = New Vector(1, 0, 0)
            projection = New Projection3d(profilePath, vec1, (0.01 / 2), True)

            projection.Transform(transformation)

            SimplePhysical.Outputs("Nut2") = projection


            'hexagon for Nut3
            translation = New Vector(-(DimG.Value + 0.01), (DimC.Value * 0.4), (-DimB.Value * 0.42))
            ' Nut3 is Nut1 with Z negated.
            rotations = New Vector(0, 0, Math.PI)
            transformation = GetTransformationMatrix(translation, rotations)
            transformation = occTransformation * transformation
            _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
            oLinearPositionCollection = New Collection(Of Position)()
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-0.006)))
            oLinearPositionCollection.Add(New Position(0.0, (-Math.Sin(Math.PI / 3) * 0.006), (-0.003)))
            oLinearPositionCollection.Add(New Position(0.0, (-Math.Sin(Math.PI / 3) * 0.006), (0.003)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (0.006)))
            oLinearPositionCollection.Add(New Position(0.0, (Math.Sin(Math.PI / 3) * 0.006), (0.003)))
            oLinearPositionCollection.Add(New Position(0.0, (Math.Sin(Math.PI / 3) * 0.006), (-0.003)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-0.006)))
            ' Create the path connecting the given curves list
            profilePath = New LineString3d(oLinearPositionCollection)
            ' Define Vector along which to project the path
            vec1 = New Vector(1, 0, 0)

            ' Create the projection
            projection = New Projection3d(profilePath, vec1, (0.01 / 2), True)

            projection.Transform(transformation)

            SimplePhysical.Outputs("Nut3") = projection


            'hexagon for Nut4
            translation = New Vector(-(DimG.Value + 0.01), (-DimC.Value * 0.4), (-DimB.Value * 0.42))
            ' Nut4 negates both Y and Z.
            rotations = New Vector(0, 0, Math.PI)
            transformation = GetTransformationMatrix(translation, rotations)
            transformation = occTransformation * transformation
            _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
            oLinearPositionCollection = New Collection(Of Position)()
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-0.006)))
            oLinearPositionCollection.Add(New Position(0.0, (-Math.Sin(Math.PI / 3) * 0.006), (-0.003)))
            oLinearPositionCollection.Add(New Position(0.0, (-Math.Sin(Math.PI / 3) * 0.006), (0.003)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (0.006)))
            oLinearPositionCollection.Add(New Position(0.0, (Math.Sin(Math.PI / 3) * 0.006), (0.003)))
            oLinearPositionCollection.Add(New Position(0.0, (Math.Sin(Math.PI / 3) * 0.006), (-0.003)))
            oLinearPositionCollection.Add(New Position(0.0, 0.0, (-0.006)))
            ' Create the path connecting the given curves list
            profilePath = New LineString3d(oLinearPositionCollection)
            ' Define Vector along which to project the path
            vec1 = New Vector(1, 0, 0)

            ' Create the projection
            projection = New Projection3d(profilePath, vec1, (0.01 / 2), True)

            projection.Transform(transformation)

            SimplePhysical.Outputs("Nut4") = projection

            'ProjectedVolume switch
            If (DimD.Value - (DimG.Value + 0.03)) > 0 Then
                ' Switch1 starts at x = −(G + 0.03), where ExtrudedSolid1's narrow edge lies, and
                ' extends D − (G + 0.03); it is drawn only when that length is positive.
                translation = New Vector(-(DimG.Value + 0.03), (DimC.Value * 0.4), 0)
                ' Tilts about X by atan(0.125·B / (0.45·C)); with the defaults that is
                ' atan(0.016161 / 0.040005) ≈ 0.384 rad, about 22°. With C at zero and B positive,
                ' the double division gives infinity and the tilt becomes π/2.
                rotations = New Vector(ArcTan(((DimB.Value * 0.125) / (DimC.Value * 0.45))), 0, Math.PI)
                transformation = GetTransformationMatrix(translation, rotations)
                transformation = occTransformation * transformation
                _SymbolGeometryHelper.SetActiveMatrix(New Matrix4X4) ' reset active matrix (set trasformation above is lost after first setting)
                oLinearPositionCollection = New Collection(Of Position)()
                ' Lever outline that starts at the origin, flares to z = ±0.01 at y = 0.005 and
                ' narrows to ±0.005 at y = 0.7·C.
                oLinearPositionCollection.Add(New Position(0.0, 0.0, 0.0))
                oLinearPositionCollection.Add(New Position(0.0, 0.005, (-0.01)))
                oLinearPositionCollection.Add(New Position(0.0, (DimC.Value * 0.7), (-0.005)))
                oLinearPositionCollection.Add(New Position(0.0, (DimC.Value * 0.7), 0.005))
                oLinearPositionCollection.Add(New Position(0.0, 0.005, 0.01))
                oLinearPositionCollection.Add(New Position(0.0, 0.0, 0.0))

                ' Create the path connecting the given curves list
                profilePath = New LineString3d(oLinearPositionCollection)
                ' Define Vector along which to project the path
                vec1 = New Vector(1, 0, 0)

                ' Create the projection
                projection = New Projection3d(profilePath, vec1, (DimD.Value - (DimG.Value + 0.03)), True)
                projection.Transform(transformation)
                SimplePhysical.Outputs("Switch1") = projection
            End If


            translation = New Vector(0, 0, 0)
            rotations = New Vector(0, 0, 0)
            occTransformation = GetTransformationMatrix(translation, rotations)

            translation = New Vector(0, 0, 0)
            rotations = New Vector(0, 0, 0)
            occTransformation = GetTransformationMatrix(translation, rotations)

            translation = New Vector(0, 0, 0)
            rotations = New Vector(0, 0, 0)
            occTransformation = GetTransformationMatrix(translation, rotations)

            translation = New Vector(0, 0, 0)
            rotations = New Vector(0, 0, 0)
            occTransformation = GetTransformationMatrix(translation, rotations)

            translation = New Vector(0, 0, 0)
            rotations = New Vector(0, 0, 0)
            occTransformation = GetTransformationMatrix(translation, rotations)

            translation = New Vector(0, 0, 0)
            rotations = New Vector(0, 0, 0)
            occTransformation = GetTransformationMatrix(translation, rotations)

        Catch ex As Exception
            ' Rethrows the exception unchanged, so a failure in one block stops every block after
            ' it.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the equipment assembly.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' Each output follows the same rule. It is skipped if the user deleted it, created when
        ' missing, and otherwise re-evaluated only while its behaviour is not user-controlled.
        ' CanDeleteIndependently then mirrors that control state.
        Try
            ' Get equipment occurrence
            _equipment = CType(Occurrence, Equipment)
            ' The _equipment assignment above must come before the cable-port calls, which read
            ' its part number and matrix.
            If DatumPoint1.HasBeenDeletedByUser = False Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    ' Outputs under user control are left as they are.
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same pattern as the datum point; CreateCablePort1 also places the new port through
            ' EvaluateCablePort1.
            If Not CablePort1.HasBeenDeletedByUser Then
                If (CablePort1.Output Is Nothing) Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If

                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            If Not CablePort2.HasBeenDeletedByUser Then
                If (CablePort2.Output Is Nothing) Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If

                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            ' EvaluateWeightCG has an empty body, so this call sets nothing.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Creates port index 1 for the equipment's part number, then places it through
    ''' EvaluateCablePort1 before returning it. EvaluateAssembly calls this only while
    ''' CablePort1.Output is Nothing, so ReferenceGeometry receives that same Nothing.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim CablePt = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        CablePt.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = CablePt
        EvaluateCablePort1(businessObject)
        CreateCablePort1 = businessObject
    End Function
    ''' <summary>
    ''' Places the port as a point at Hub1's spot, (−F, 0, B/2 + E), in equipment coordinates. The
    ''' rotation (0, −π/2, 0) makes local entries 0–2 equal to (0, 0, 1), so the normal taken from
    ''' XAxis points along the equipment's +Z.
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
        Dim CablePt As CablePort = CType(businessObject, CablePort)
        CablePt.PortConstraint.PortPlacementType = PortPlacementType.Point

        Dim translation = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
        Dim rotations = New Vector(0, -Math.PI / 2, 0)
        ' The equipment matrix is on the left and the local matrix on the right; the Object
        ' returned by GetTransformationMatrix is converted before the multiply.
        Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, rotations), Matrix4X4)
        CType(CablePt, DistributionPort).Location = matrix.Origin
        CType(CablePt, DistributionPort).NormalVector = matrix.XAxis
    End Sub

    ''' <summary>
    ''' Same as CreateCablePort1 but with port index 2, placed by EvaluateCablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim CablePt = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        CablePt.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As BusinessObject = CablePt
        EvaluateCablePort2(businessObject)
        CreateCablePort2 = businessObject
    End Function
    ''' <summary>
    ''' Point port at Hub2's spot, z = B/2 + E − ThruFeed. The rotation (0, +π/2, 0) makes local
    ''' entries 0–2 equal to (0, 0, −1), so the normal points along −Z, opposite CablePort1's.
    ''' </summary>
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)
        Dim CablePt As CablePort = CType(businessObject, CablePort)
        CablePt.PortConstraint.PortPlacementType = PortPlacementType.Point

        Dim translation = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value - DimThruFeed.Value)
        Dim rotations = New Vector(0, Math.PI / 2, 0)
        Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, rotations), Matrix4X4)
        CType(CablePt, DistributionPort).Location = matrix.Origin
        CType(CablePt, DistributionPort).NormalVector = matrix.XAxis
    End Sub


    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the origin with Z as its axis direction, then
    ''' positions it through EvaluateDatumPoint1.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim position As Position = New Position(0, 0, 0)
        Dim genericShape As GenericShape = CreateDatumShape("DatumPoint1", 256, AxisDirection.Z, position, False)

        Dim businessObject As BusinessObject = genericShape
        EvaluateDatumPoint1(businessObject)
        CreateDatumPoint1 = businessObject
    End Function

    ''' <summary>
    ''' Pins the datum back to the parent's origin each time it is re-evaluated.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)

        Dim genericShape As GenericShape = CType(businessObject, GenericShape)

        Dim position As Position = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(genericShape, position)
    End Sub

    ''' <summary>
    ''' Thin wrapper over Math.Atan. The result lies between −π/2 and π/2, reaching those limits
    ''' only for infinite input.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ArcTan = Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG with an empty body, so no weight or centre of gravity is computed
    ''' here.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
    ''' <summary>
    ''' Plain holder for a PipePortDef's values, filled once in the constructor.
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

        ''' <summary>
        ''' Copies each value field by field. FlangeProjection and SeatingDepth take their source
        ''' values only when TerminationClass is 5 and are 0 otherwise.
        ''' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth always keep the raw
        ''' values.
        ''' </summary>
        Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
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
            ' The NPD is split into a numeric size and a units string.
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
