' Builds the 3D symbol and connection points of an equipment item from eleven length inputs.
' ConstructOutputs adds solids to the physical aspect: a box reaching from the origin toward −X, a
' thin plate and four hexagonal prisms on its far face, two cylinders at diagonal corners, plates
' and cylinders above and below the box in Z, a trapezoidal prism and two more cylinders beyond
' the plate. EvaluateAssembly then creates or refreshes a datum point at the origin and two cable
' ports at the Z ends. Every body and port is placed by GetTransformationMatrix, which turns three
' angles into a rotation through a quaternion and adds a translation.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services
<SymbolVersion("1.0.0.0")>
<VariableOutputs()>
<CacheOption(CType(4, CacheOptionType))>
Public Class EDSXCS_TF_SG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
#Region "Class Variables"
    ''' <summary>
    ''' Set to Occurrence at the start of EvaluateAssembly and read by the cable port methods for
    ''' the part number and the placement matrix, so those methods work only after EvaluateAssembly
    ''' has assigned it.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Definition of Inputs"
    ' Set the common inputs
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Each attribute gives the input's index, name, description and a default value; the worked
    ''' numbers in the comments below use these defaults. B is the Z height of the box and cover
    ''' (±B/2) and also scales the nut, LED and trapezoid positions and the port heights.
    ''' </summary>
    <InputDouble(2, "DimB", "B", 0.129286)> Public DimB As InputDouble
    ''' <summary>
    ''' Half of this value is the radius of both bolt-hole cylinders, so the default gives a radius
    ''' of 0.004318.
    ''' </summary>
    <InputDouble(3, "DimBHDia", "Bolt Hole Diameter", 0.008636)> Public DimBHDia As InputDouble
    ''' <summary>
    ''' The two bolt holes sit at (0, ±Gap1/2, ±Gap2/2) with matching signs, so Gap1 is their centre
    ''' spacing in Y and Gap2 their spacing in Z; with the defaults the first hole is at (0,
    ''' 0.033401, 0.074676).
    ''' </summary>
    <InputDouble(4, "DimBHGap1", "Bolt Hole Gap 1", 0.066802)> Public DimBHGap1 As InputDouble
    <InputDouble(5, "DimBHGap2", "Bolt Hole Gap 2", 0.149352)> Public DimBHGap2 As InputDouble
    ''' <summary>
    ''' C is the Y width of the box and cover (±C/2); the nuts sit at ±0.4C, the trapezoidal prism
    ''' is 0.8C long and each mounting plate is C/2 wide.
    ''' </summary>
    <InputDouble(6, "DimC", "C", 0.0889)> Public DimC As InputDouble
    ''' <summary>
    ''' D sets how far the first small cylinder reaches along −X; both of those cylinders are built
    ''' only while D exceeds G + 0.03.
    ''' </summary>
    <InputDouble(7, "DimD", "D", 0.187452)> Public DimD As InputDouble
    ''' <summary>
    ''' E is the height of the upper plate and the length of the upper hub cylinder, and adds to B/2
    ''' to give the upper port's Z position.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.020574)> Public DimE As InputDouble
    ''' <summary>
    ''' F is used both as the hub cylinder radius (F * 2 / 2) and as the −X offset of the hubs and
    ''' both cable ports.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.01905)> Public DimF As InputDouble
    ''' <summary>
    ''' G is the box depth: the box spans x from −G to 0 and the cover, nuts, trapezoid and small
    ''' cylinders are all placed relative to −G.
    ''' </summary>
    <InputDouble(10, "DimG", "G", 0.077724)> Public DimG As InputDouble
    ''' <summary>
    ''' H is the bolt-hole length and the thickness of both plates; a value of zero or less skips
    ''' all four of those bodies.
    ''' </summary>
    <InputDouble(11, "DimH", "H", 0.011938)> Public DimH As InputDouble
    ''' <summary>
    ''' ThruFeed is the Z distance between the two cable ports: port 1 is at B/2 + E and port 2 at
    ''' B/2 + E − ThruFeed. The lower hub and plate use the remainder ThruFeed − (B + E), which is
    ''' 0.022352 with the defaults.
    ''' </summary>
    <InputDouble(12, "DimThruFeed", "Thru Feed", 0.172212)> Public DimThruFeed As InputDouble
#End Region

#Region "Definition of ReferencesToOtherObjects"
    ''' <summary>
    ''' Every solid from ConstructOutputs is stored in this aspect's Outputs collection under a
    ''' string key, and that key names the body within the symbol.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))> Public SimplePhysical As AspectDefinition
#End Region

#Region "Definition of Outputs"
    ''' <summary>
    ''' The three assembly outputs are filled by EvaluateAssembly rather than by ConstructOutputs:
    ''' each is created on the first evaluation and re-evaluated later unless the user deleted it or
    ''' controls it.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' CablePort1 holds the port created with index 1 at the upper hub position, and CablePort2 the
    ''' port with index 2 at the lower one.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput
#End Region

    ''' <summary>
    ''' Has no As clause, so it returns Object; the port methods therefore CType the result to
    ''' Matrix4X4. The Y angle drives s1/c1, Z drives s2/c2 and X drives s3/c3, and the three
    ''' half-angle rotations are combined into one unit quaternion before being expanded into a
    ''' rotation matrix.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        '   Function Name   :  GetTransformationMatrix
        '
        '   Description      : This function accepts a translation vector and a rotation vector (euler angles in radians).
        '                      It returns a matrix translated by the given translation vector and rotated by the given rotation vector.

        ' Legend: sX equals sin, cX equals cos.
        Dim s1 As Double = Math.Sin(eulerAngles.Y / 2)
        Dim c1 As Double = Math.Cos(eulerAngles.Y / 2)
        Dim s2 As Double = Math.Sin(eulerAngles.Z / 2)
        Dim c2 As Double = Math.Cos(eulerAngles.Z / 2)
        ' Half angles are needed because a rotation quaternion holds the sine and cosine of half
        ' the turn; for a 180° turn the Z pair is s2 = 1, c2 = 0.
        Dim s3 As Double = Math.Sin(eulerAngles.X / 2)
        Dim c3 As Double = Math.Cos(eulerAngles.X / 2)
        ' These two products occur in both x and w, so they are computed once.
        Dim c1c2 As Double = c1 * c2
        Dim s1s2 As Double = s1 * s2

        ' Set the values of the quaternion
        Dim x As Double = s3 * c1c2 - c3 * s1s2
        Dim y As Double = c3 * s1 * c2 + s3 * c1 * s2
        Dim z As Double = c3 * c1 * s2 - s3 * s1 * c2
        ' Example with angles (0, 0, π): s1 = 0, c1 = 1, s2 = 1, c2 = 0, s3 = 0, c3 = 1, giving x
        ' = 0, y = 0, z = 1, w = 0.
        Dim w As Double = c3 * c1c2 + s3 * s1s2

        ' Entries 0–2, 4–6 and 8–10 hold the rotated X, Y and Z directions, entries 3, 7 and 11
        ' are zero, and 12–14 hold the translation, so a transformed point is first rotated about
        ' the origin and then moved.
        Dim tMatrix As New Matrix4X4
        ' Set the values of the matrix based on the quaternion values
        tMatrix.SetIndexValue(0, (w * w) + (x * x) - (y * y) - (z * z))
        tMatrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        ' For angles (0, π/2, 0), y = w = √2/2 and x = z = 0, so this entry becomes −1 and entry 8
        ' becomes +1: the X direction is turned onto −Z. For −π/2 the signs swap and X is turned
        ' onto +Z.
        tMatrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        tMatrix.SetIndexValue(3, 0)
        ' For angles (0, 0, π/2), z = w = √2/2, so entry 1 is +1 and this entry is −1: X turns
        ' onto +Y and Y onto −X.
        tMatrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        tMatrix.SetIndexValue(5, (w * w) - (x * x) + (y * y) - (z * z))
        tMatrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        tMatrix.SetIndexValue(7, 0)
        tMatrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        tMatrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        tMatrix.SetIndexValue(10, (w * w) - (x * x) - (y * y) + (z * z))
        tMatrix.SetIndexValue(11, 0)
        ' The translation is stored unrotated, so a body's placement vector is its final offset
        ' regardless of the angles.
        tMatrix.SetIndexValue(12, translation.X)
        tMatrix.SetIndexValue(13, translation.Y)
        tMatrix.SetIndexValue(14, translation.Z)
        ' Keeping this entry at 1 with zeros in 3, 7 and 11 keeps the matrix affine, so products
        ' with other placement matrices stay valid placements.
        tMatrix.SetIndexValue(15, 1)
        Return tMatrix
    End Function

    ''' <summary>
    ''' Creates the symbol geometry outputs.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' Each block below repeats the same steps: choose a translation and angles, build the
        ' placement matrix, create a body at the origin, then transform it and store it under its
        ' name. Most blocks run only when the length they use is positive.
        Try
            ' Initialize the geometry creation class.
            Dim geometryHelper As New SymbolGeometryHelper()
            ' Overwritten in each block with that block's placement, so no block depends on a
            ' value left by another.
            Dim matrix As New Matrix4X4()
            Dim objGeom3d As Geometry3d

            ' Shared scratch values; each block sets all six before building its matrix, so
            ' nothing carries over between blocks.
            Dim vectorX As Double = 0
            Dim vectorY As Double = 0
            Dim vectorZ As Double = 0

            Dim rotX As Double = 0
            Dim rotY As Double = 0
            Dim rotZ As Double = 0

            Dim translation As New Vector(0, 0, 0)
            Dim eulerAngles As New Vector(0, 0, 0)
            Dim compositeMatrix As New Matrix4X4
            ' Zero translation and zero angles give w = 1 and x = y = z = 0, which is the
            ' identity. Each compositeMatrix * matrix below therefore leaves the part placement
            ' unchanged, and a non-zero value here would move or turn every body at once.
            compositeMatrix = GetTransformationMatrix(translation, eulerAngles)


            ' Both bolt holes share this H check, so either both are present or both are missing.
            If DimH.Value > 0 Then
                vectorX = 0
                vectorY = DimBHGap1.Value / 2
                vectorZ = DimBHGap2.Value / 2
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                ' The 180° turn about Z flips X (see GetTransformationMatrix), so a cylinder built
                ' along +X is moved onto the −X side, into the box.
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                ' Each block gives the helper a newly constructed matrix instead of its computed
                ' placement; the placement is applied afterward through Transform.
                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                objGeom3d = geometryHelper.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)

                ' Transform applies the rotation and then the translation to the cylinder created
                ' at the origin.
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("BoltHole1") = objGeom3d

            End If

            ' Same as the first hole with both offsets negated, so the holes sit at diagonally
            ' opposite corners, for example (0, −0.033401, −0.074676) with the defaults.
            If DimH.Value > 0 Then
                vectorX = 0
                vectorY = -DimBHGap1.Value / 2
                vectorZ = -DimBHGap2.Value / 2
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                objGeom3d = geometryHelper.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)

                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("BoltHole2") = objGeom3d

            End If

            ' The rectangular profile lies at x = 0 and is extruded G along +X; the 180° turn then
            ' places the box between x = −G and 0.
            If DimG.Value > 0 Then
                vectorX = 0
                vectorY = 0
                vectorZ = 0
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                ' Assign Profile Points
                Dim profilePts As Collection(Of Position) = New Collection(Of Position)
                ' The five points trace a C by B rectangle in the YZ plane, and the last point
                ' repeats the first so the line string is closed before projection.
                profilePts.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                profilePts.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
                profilePts.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
                profilePts.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
                profilePts.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))

                ' Assign projection line string
                Dim ICurve As ICurve = New LineString3d(profilePts)

                'assign the vector projection
                Dim projVector As Vector = New Vector(1.0, 0, 0)

                'build the geometry object
                objGeom3d = New Projection3d(ICurve, projVector, DimG.Value, True)

                ' Transform the Geometry
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("Enclosure1") = objGeom3d

            End If

            Dim IsCover As Boolean = True
            ' The condition is always True, so the cover is created for every input set. Its 0.01
            ' thick extrusion is flipped to −0.01..0 and then shifted by −G, so it spans −G − 0.01
            ' to −G, on the far face of the box.
            If True Then
                vectorX = -DimG.Value
                vectorY = 0
                vectorZ = 0
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                ' Assign Profile Points
                Dim profilePts As Collection(Of Position) = New Collection(Of Position)
                profilePts.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                profilePts.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
                profilePts.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
                profilePts.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
                profilePts.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))

                ' Assign projection line string
                Dim ICurve As ICurve = New LineString3d(profilePts)

                'assign the vector projection
                Dim projVector As Vector = New Vector(1.0, 0, 0)

                'build the geometry object
                objGeom3d = New Projection3d(ICurve, projVector, 0.01, True)

                ' Transform the Geometry
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("EnclosureCover1") = objGeom3d
            End If

            ' Built for any positive C. The 90° turn about Z maps a point (x, y, z) to (−y, x, z):
            ' the 0.8C extrusion becomes Y from 0 to 0.8C, then shifted by −0.4C to ±0.4C, and the
            ' profile's Y range of 0 to 0.02 becomes X from −G − 0.03 to −G − 0.01.
            If DimC.Value * 0.8 > 0 Then
                vectorX = -DimG.Value - 0.01
                vectorY = -DimC.Value * 0.4
                vectorZ = 0
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI / 2
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                ' Assign Profile Points
                Dim profilePts As Collection(Of Position) = New Collection(Of Position)
                ' Trapezoid in the YZ plane: its base at y = 0 spans ±0.35B in Z and narrows to
                ' ±0.25B at y = 0.02; the last point closes it.
                profilePts.Add(New Position(0, 0, -DimB.Value * 0.35))
                profilePts.Add(New Position(0, 0.02, -DimB.Value * 0.25))
                profilePts.Add(New Position(0, 0.02, DimB.Value * 0.25))
                profilePts.Add(New Position(0, 0, DimB.Value * 0.35))
                profilePts.Add(New Position(0, 0, -DimB.Value * 0.35))

                ' Assign projection line string
                Dim ICurve As ICurve = New LineString3d(profilePts)

                'assign the vector projection
                Dim projVector As Vector = New Vector(1.0, 0, 0)

                'build the geometry object
                objGeom3d = New Projection3d(ICurve, projVector, DimC.Value * 0.8, True)

                ' Transform the Geometry
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("ExtrudedSolid2") = objGeom3d

            End If

            ' With the defaults the hub is placed at (−0.01905, 0, 0.085217), the same point as
            ' cable port 1. F * 2 / 2 evaluates to F, so the radius is F.
            If DimE.Value > 0 Then
                vectorX = -DimF.Value
                vectorY = 0
                vectorZ = DimB.Value / 2 + DimE.Value
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = Math.PI / 2
                rotZ = 0
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                objGeom3d = geometryHelper.CreateCylinder(OccurrenceConnection, DimF.Value * 2 / 2, DimE.Value)

                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("Hub1") = objGeom3d

            End If

            ' The length is what ThruFeed leaves after B + E; with the defaults it is 0.172212 −
            ' 0.14986 = 0.022352, and the hub is placed at z = 0.085217 − 0.172212 = −0.086995,
            ' the same point as cable port 2.
            If DimThruFeed.Value - (DimB.Value + DimE.Value) > 0 Then
                vectorX = -DimF.Value
                vectorY = 0
                vectorZ = DimB.Value / 2 + DimE.Value - DimThruFeed.Value
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = -Math.PI / 2
                rotZ = 0
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                objGeom3d = geometryHelper.CreateCylinder(OccurrenceConnection, DimF.Value * 2 / 2, DimThruFeed.Value - (DimB.Value + DimE.Value))

                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("Hub2") = objGeom3d

            End If

            ' The length D − (G + 0.03) is the gap between x = −D, where this cylinder is placed,
            ' and x = −(G + 0.03), the outer face of the trapezoid; with the defaults it is
            ' 0.187452 − 0.107724 = 0.079728.
            If DimD.Value - (DimG.Value + 0.03) > 0 Then
                vectorX = -DimD.Value
                vectorY = 0
                vectorZ = DimB.Value * 0.13
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = 0
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                objGeom3d = geometryHelper.CreateCylinder(OccurrenceConnection, 0.0125, DimD.Value - (DimG.Value + 0.03))

                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("LED1") = objGeom3d

            End If

            ' Halving does not change the sign, so this test matches the previous one and both
            ' cylinders appear together. This one starts at x = −(G + 0.03), is offset to the
            ' opposite Z side (−0.13B) and is half as long, 0.039864 with the defaults.
            If (DimD.Value - (DimG.Value + 0.03)) / 2 > 0 Then
                vectorX = -(DimG.Value + 0.03)
                vectorY = 0
                vectorZ = -DimB.Value * 0.13
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                objGeom3d = geometryHelper.CreateCylinder(OccurrenceConnection, 0.0125, (DimD.Value - (DimG.Value + 0.03)) / 2)

                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("LED2") = objGeom3d

            End If

            ' The profile is C/2 wide and E tall, centred at y = C/4 and z = (E + B)/2, so the
            ' plate covers y from 0 to C/2 and z from B/2 to B/2 + E, and after the flip x from −H
            ' to 0. With the defaults z runs from 0.064643 to 0.085217.
            If DimH.Value > 0 Then
                vectorX = 0
                vectorY = DimC.Value / 4
                vectorZ = (DimE.Value + DimB.Value) / 2
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                ' Assign Profile Points
                Dim profilePts As Collection(Of Position) = New Collection(Of Position)
                profilePts.Add(New Position(0, -(DimC.Value / 2) / 2, -DimE.Value / 2, False))
                profilePts.Add(New Position(0, DimC.Value / 2 / 2, -DimE.Value / 2, False))
                profilePts.Add(New Position(0, DimC.Value / 2 / 2, DimE.Value / 2, False))
                profilePts.Add(New Position(0, -(DimC.Value / 2) / 2, DimE.Value / 2, False))
                profilePts.Add(New Position(0, -(DimC.Value / 2) / 2, -DimE.Value / 2, False))

                ' Assign projection line string
                Dim ICurve As ICurve = New LineString3d(profilePts)

                'assign the vector projection
                Dim projVector As Vector = New Vector(1.0, 0, 0)

                'build the geometry object
                objGeom3d = New Projection3d(ICurve, projVector, DimH.Value, True)

                ' Transform the Geometry
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("MountPlate1") = objGeom3d

            End If

            ' Mirrors the upper plate: it covers y from −C/2 to 0, and its height is the remainder
            ' ThruFeed − (B + E) instead of E. Only H is tested here.
            If DimH.Value > 0 Then
                vectorX = 0
                vectorY = -DimC.Value / 4
                ' Centring at −L/2 − B/2, where L = ThruFeed − (B + E), makes the plate span z
                ' from −B/2 − L to −B/2; with the defaults that is −0.086995 to −0.064643, ending
                ' at the height of cable port 2.
                vectorZ = -((DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2) - DimB.Value / 2
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                ' Assign Profile Points
                Dim profilePts As Collection(Of Position) = New Collection(Of Position)
                profilePts.Add(New Position(0, -(DimC.Value / 2) / 2, -(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))
                profilePts.Add(New Position(0, DimC.Value / 2 / 2, -(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))
                profilePts.Add(New Position(0, DimC.Value / 2 / 2, (DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))
                profilePts.Add(New Position(0, -(DimC.Value / 2) / 2, (DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))
                profilePts.Add(New Position(0, -(DimC.Value / 2) / 2, -(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False))

                ' Assign projection line string
                Dim ICurve As ICurve = New LineString3d(profilePts)

                'assign the vector projection
                Dim projVector As Vector = New Vector(1.0, 0, 0)

                'build the geometry object
                objGeom3d = New Projection3d(ICurve, projVector, DimH.Value, True)

                ' Transform the Geometry
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("MountPlate2") = objGeom3d

            End If

            Dim ISZero As Boolean = True
            ' Always built. The six profile points are corners of a regular hexagon of radius
            ' 0.006: two at (0, ±0.006) in Y, Z and four at (±sin 60° × 0.006, ±0.003), about
            ' ±0.005196 in Y. The 0.005 extrusion is flipped and shifted by −(G + 0.01), so each
            ' nut spans −G − 0.015 to −G − 0.01, against the outer face of the cover.
            If True Then
                vectorX = -(DimG.Value + 0.01)
                vectorY = DimC.Value * 0.4
                vectorZ = DimB.Value * 0.42
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                ' Assign Profile Points
                Dim profilePts As Collection(Of Position) = New Collection(Of Position)
                profilePts.Add(New Position(0, 0, -0.006))
                profilePts.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
                profilePts.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
                profilePts.Add(New Position(0, 0, 0.006))
                profilePts.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
                profilePts.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
                profilePts.Add(New Position(0, 0, -0.006))

                ' Assign projection line string
                Dim ICurve As ICurve = New LineString3d(profilePts)

                'assign the vector projection
                Dim projVector As Vector = New Vector(1.0, 0, 0)

                'build the geometry object
                objGeom3d = New Projection3d(ICurve, projVector, 0.005, True)

                ' Transform the Geometry
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("Nut1") = objGeom3d
            End If

            Dim ISZero2 As Boolean = True
            ' Same nut mirrored to −0.4C in Y; with the defaults the four nuts sit at (±0.03556,
            ' ±0.05430) in Y and Z.
            If True Then
                vectorX = -(DimG.Value + 0.01)
                vectorY = -DimC.Value * 0.4
                vectorZ = DimB.Value * 0.42
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                ' Assign Profile Points
                Dim profilePts As Collection(Of Position) = New Collection(Of Position)
                profilePts.Add(New Position(0, 0, -0.006))
                profilePts.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
                profilePts.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
                profilePts.Add(New Position(0, 0, 0.006))
                profilePts.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
                profilePts.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
                profilePts.Add(New Position(0, 0, -0.006))

                ' Assign projection line string
                Dim ICurve As ICurve = New LineString3d(profilePts)

                'assign the vector projection
                Dim projVector As Vector = New Vector(1.0, 0, 0)

                'build the geometry object
                objGeom3d = New Projection3d(ICurve, projVector, 0.005, True)

                ' Transform the Geometry
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("Nut2") = objGeom3d
            End If

            Dim ISZero3 As Boolean = True
            ' Same nut at +0.4C in Y and −0.42B in Z.
            If True Then
                vectorX = -(DimG.Value + 0.01)
                vectorY = DimC.Value * 0.4
                vectorZ = -DimB.Value * 0.42
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                ' Assign Profile Points
                Dim profilePts As Collection(Of Position) = New Collection(Of Position)
                profilePts.Add(New Position(0, 0, -0.006))
                profilePts.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
                profilePts.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
                profilePts.Add(New Position(0, 0, 0.006))
                profilePts.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
                profilePts.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
                profilePts.Add(New Position(0, 0, -0.006))

                ' Assign projection line string
                Dim ICurve As ICurve = New LineString3d(profilePts)

                'assign the vector projection
                Dim projVector As Vector = New Vector(1.0, 0, 0)

                'build the geometry object
                objGeom3d = New Projection3d(ICurve, projVector, 0.005, True)

                ' Transform the Geometry
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("Nut3") = objGeom3d
            End If

            Dim ISZero4 As Boolean = True
            ' Last nut at −0.4C in Y and −0.42B in Z, completing the four corners.
            If True Then
                vectorX = -(DimG.Value + 0.01)
                vectorY = -DimC.Value * 0.4
                vectorZ = -DimB.Value * 0.42
                translation = New Vector(vectorX, vectorY, vectorZ)

                rotX = 0
                rotY = 0
                rotZ = Math.PI
                eulerAngles = New Vector(rotX, rotY, rotZ)

                matrix =
                    GetTransformationMatrix(translation, eulerAngles)

                matrix = compositeMatrix * matrix

                geometryHelper.SetActiveMatrix(New Matrix4X4)

                ' Build the symbol
                ' Assign Profile Points
                Dim profilePts As Collection(Of Position) = New Collection(Of Position)
                profilePts.Add(New Position(0, 0, -0.006))
                profilePts.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
                profilePts.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
                profilePts.Add(New Position(0, 0, 0.006))
                profilePts.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
                profilePts.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
                profilePts.Add(New Position(0, 0, -0.006))

                ' Assign projection line string
                Dim ICurve As ICurve = New LineString3d(profilePts)

                'assign the vector projection
                Dim projVector As Vector = New Vector(1.0, 0, 0)

                'build the geometry object
                objGeom3d = New Projection3d(ICurve, projVector, 0.005, True)

                ' Transform the Geometry
                objGeom3d.Transform(matrix)
                SimplePhysical.Outputs("Nut4") = objGeom3d
            End If

            ' Each of these repeated blocks rebuilds compositeMatrix from zero translation and
            ' zero angles, which gives the identity again, and they come after every output has
            ' been stored.
            vectorX = 0
            vectorY = 0
            vectorZ = 0
            translation = New Vector(vectorX, vectorY, vectorZ)

            rotX = 0
            rotY = 0
            rotZ = 0
            eulerAngles = New Vector(rotX, rotY, rotZ)

            compositeMatrix =
                GetTransformationMatrix(translation, eulerAngles)

            vectorX = 0
            vectorY = 0
            vectorZ = 0
            translation = New Vector(vectorX, vectorY, vectorZ)

            rotX = 0
            rotY = 0
            rotZ = 0
            eulerAngles = New Vector(rotX, rotY, rotZ)

            compositeMatrix =
                GetTransformationMatrix(translation, eulerAngles)

            vectorX = 0
            vectorY = 0
            vectorZ = 0
            translation = New Vector(vectorX, vectorY, vectorZ)

            rotX = 0
            rotY = 0
            rotZ = 0
            eulerAngles = New Vector(rotX, rotY, rotZ)

            compositeMatrix =
                GetTransformationMatrix(translation, eulerAngles)

            vectorX = 0
            vectorY = 0
            vectorZ = 0
            translation = New Vector(vectorX, vectorY, vectorZ)

            rotX = 0
            rotY = 0
            rotZ = 0
            eulerAngles = New Vector(rotX, rotY, rotZ)

            compositeMatrix =
                GetTransformationMatrix(translation, eulerAngles)

            vectorX = 0
            vectorY = 0
            vectorZ = 0
            translation = New Vector(vectorX, vectorY, vectorZ)

            rotX = 0
            rotY = 0
            rotZ = 0
            eulerAngles = New Vector(rotX, rotY, rotZ)

            compositeMatrix =
                GetTransformationMatrix(translation, eulerAngles)

            vectorX = 0
            vectorY = 0
            vectorZ = 0
            translation = New Vector(vectorX, vectorY, vectorZ)

            rotX = 0
            rotY = 0
            rotZ = 0
            eulerAngles = New Vector(rotX, rotY, rotZ)

            compositeMatrix =
                GetTransformationMatrix(translation, eulerAngles)

        Catch ex As System.Exception
            ' Throw with no argument rethrows the caught exception with its original stack trace,
            ' so the failure reaches the caller unchanged.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores the occurrence first, because the port and datum methods called below read it through
    ''' _equipment. Then, for each of the three outputs in turn: skip it if the user deleted it,
    ''' create it if it does not exist yet, otherwise re-evaluate it only when the user does not
    ''' control its behaviour. Weight and CG are evaluated last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            'Get the equipment instance
            _equipment = Occurrence

            'Set this output collections
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A new output is placed as soon as it is created, because each Create method
                ' calls the matching Evaluate method before returning.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    'Update output only if The Behavior is not controlled by user
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                'Update the flag. this property can be used in Attribute mapping
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same steps as the datum point, repeated for the first cable port.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    'Update output only if The Behavior is not controlled by user
                    EvaluateCablePort1(CablePort1.Output)
                End If
                'Update the flag. this property can be used in Attribute mapping
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Same steps again for the second cable port.
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    'Update output only if The Behavior is not controlled by user
                    EvaluateCablePort2(CablePort2.Output)
                End If
                'Update the flag. this property can be used in Attribute mapping
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            'set outputs
            EvaluateWeightCG(Occurrence)
        Catch ex As System.Exception
            ' Rethrows the caught exception with its original stack trace.
            Throw
        End Try
    End Sub

#Region "Cable Port 1"
    ''' <summary>
    ''' Creates the Equipment Cable Port 1
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateCablePort1() As BusinessObject
        'Create CablePort
        Dim cableNozzle As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        'Set the origin of the CablePort
        cableNozzle.PortConstraint.ReferenceGeometry = CablePort1.Output

        'Update the Position and Orientation of the CablePort
        Dim cableNozzleBO As BusinessObject = cableNozzle
        ' Placing the port here means a new port already has its location and normal before
        ' EvaluateAssembly stores it in CablePort1.Output.
        EvaluateCablePort1(cableNozzleBO)

        Return cableNozzleBO
    End Function

    ''' <summary>
    ''' Evaluate Position and Orientation of the Equipment Cable Port 1
    ''' </summary>
    ''' <param name="BusinessObject">Input BusinessObject (Port Member)</param>
    ''' <remarks>
    ''' During Evaluate Stage this method is called for all non user modified 
    ''' outputs to update Port information of the Equipment
    ''' </remarks>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' The implicit conversion requires the object passed in to be a CablePort, which is the
        ' case for the outputs created by CreateCablePort1.
        Dim cableNozzle As CablePort = businessObject

        'Set the port placement type so that Orientation can be updated during ship move / spin
        cableNozzle.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        'Set the location and direction of the Equipment Cable Port 1
        Dim vectorX As Double = -DimF.Value
        ' The translation matches the upper hub cylinder, (−F, 0, B/2 + E), which is (−0.01905, 0,
        ' 0.085217) with the defaults.
        Dim vectorY As Double = 0
        Dim vectorZ As Double = DimB.Value / 2 + DimE.Value
        Dim translation As New Vector(vectorX, vectorY, vectorZ)

        Dim rotX As Double = 0
        ' A turn of −π/2 about Y maps the X direction onto +Z (see GetTransformationMatrix), so
        ' the port normal read from XAxis points up, away from the box.
        Dim rotY As Double = -Math.PI / 2
        Dim rotZ As Double = 0
        Dim eulerAngles = New Vector(rotX, rotY, rotZ)

        Dim matrix As Matrix4X4

        ' The equipment's own matrix is combined with the local placement, so the port's world
        ' location and normal follow the equipment when it is moved or turned.
        matrix = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        Dim distPort As DistributionPort = cableNozzle

        ' Origin takes the translation part of the combined matrix and XAxis its rotated X
        ' direction, which becomes the port normal.
        distPort.Location = matrix.Origin
        distPort.NormalVector = matrix.XAxis
    End Sub
#End Region

#Region "Cable Port 2"
    ''' <summary>
    ''' Creates the Equipment Cable Port 2
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateCablePort2() As BusinessObject
        'Create CablePort
        Dim cableNozzle As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)

        'Set the origin of the CablePort
        cableNozzle.PortConstraint.ReferenceGeometry = CablePort2.Output

        'Update the Position and Orientation of the CablePort
        Dim cableNozzleBO As BusinessObject = cableNozzle
        EvaluateCablePort2(cableNozzleBO)

        Return cableNozzleBO
    End Function

    ''' <summary>
    ''' Evaluate Position and Orientation of the Equipment Cable Port 2
    ''' </summary>
    ''' <param name="BusinessObject">Input BusinessObject (Port Member)</param>
    ''' <remarks>
    ''' During Evaluate Stage this method is called for all non user modified 
    ''' outputs to update Port information of the Equipment
    ''' </remarks>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        ' Same as the first port's evaluation, but at the lower hub position and with the normal
        ' reversed.
        Dim cableNozzle As CablePort = businessObject

        'Set the port placement type so that Orientation can be updated during ship move / spin
        cableNozzle.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        'Set the location and direction of the Equipment Cable Port 2
        Dim vectorX As Double = -DimF.Value
        Dim vectorY As Double = 0
        ' B/2 + E − ThruFeed places this port exactly ThruFeed below port 1; with the defaults z =
        ' −0.086995.
        Dim vectorZ As Double = DimB.Value / 2 + DimE.Value - DimThruFeed.Value
        Dim translation As New Vector(vectorX, vectorY, vectorZ)

        Dim rotX As Double = 0
        ' A turn of +π/2 about Y maps X onto −Z, so this port's normal points down, opposite to
        ' port 1.
        Dim rotY As Double = Math.PI / 2
        Dim rotZ As Double = 0
        Dim eulerAngles = New Vector(rotX, rotY, rotZ)

        Dim matrix As Matrix4X4

        ' Combined with the equipment matrix in the same order as port 1, so both ports keep their
        ' relative placement when the equipment moves.
        matrix = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        Dim distPort As DistributionPort = cableNozzle

        distPort.Location = matrix.Origin
        distPort.NormalVector = matrix.XAxis
    End Sub
#End Region
#Region "Equipment Datum Point 1"
    ''' <summary>
    ''' Creates the Equipment Datum Point 1
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateDatumPoint1() As BusinessObject
        ' Created at the local origin; the matching Evaluate call below sets its actual position
        ' relative to the parent.
        Dim origin As Position = New Position(0, 0, 0)

        'Create a GenericShape
        Dim genericShap As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), origin, False)

        Dim shapeObject As BusinessObject = genericShap

        'Update the Position of the GenericShap
        EvaluateDatumPoint1(shapeObject)

        ' The shape is returned already positioned, so EvaluateAssembly can store it directly.
        Return shapeObject
    End Function

    ''' <summary>
    ''' Evaluate Position and Orientation of the Datum Point 1
    ''' </summary>
    ''' <param name="BusinessObject">Input BusinessObject (GenericShape)</param>
    ''' <remarks>
    ''' During Evaluate Stage this method is called for all non user modified 
    ''' outputs to update Datum Point Shape information of the Equipment
    ''' </remarks>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        ' The object passed in must be a GenericShape, which holds for shapes made by
        ' CreateDatumPoint1.
        Dim genericShap As GenericShape = businessObject

        'Set the location of the Datum Point 1
        Dim origin As Position = New Position(0, 0, 0)
        ' Position (0, 0, 0) relative to the parent puts the datum point at the equipment's own
        ' origin, which is also the common reference of every body built in ConstructOutputs.
        SetChildPositonRelativeToParent(genericShap, origin)

    End Sub
#End Region
#Region "Arc Tan"
    ''' <summary>
    ''' Copies the fields of a PipePortDef into plain public fields. The copy is made once, in the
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

        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are copied only for termination class 5; for any
            ' other class both are set to 0. The underlying values are still kept in
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth.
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
            ' The nominal size and its unit string are stored in separate fields, so any code
            ' reading NPD must read NPDUnitType to interpret it.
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
    ''' <summary>
    ''' Thin wrapper over Math.Atan; the result is in radians, between −π/2 and π/2, and an infinite
    ''' input gives ±π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function
#End Region
#Region "Calculate Weight and CG Code"
    ''' <summary>
    ''' Fulfils ICustomWeightCG and is the last call in EvaluateAssembly; with an empty body that
    ''' call sets no weight or centre of gravity.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub
#End Region
End Class
