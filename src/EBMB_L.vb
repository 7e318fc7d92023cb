' Builds the parametric model of an equipment item from fifteen dimension inputs. ConstructOutputs
' writes boxes, cylinders and truncated prisms into the Physical aspect, and EvaluateAssembly
' creates or refreshes one datum point and six cable ports. Every placement goes through
' GetTransformationMatrix, which turns a translation and X, Y and Z rotation angles into a 4x4
' matrix. Shapes are built at a local origin and then moved by that matrix, while ports multiply
' it by the equipment's own matrix to get global positions. EvaluateAssembly must set _equipment
' before any port method runs. Three conduit cylinders reuse the frames of ports 1, 3 and 5, so
' the two sets stay aligned only if they are edited together.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' VariableOutputs suits ConstructOutputs, where most physical outputs are written only when their
''' computed size is positive, so the set of outputs present changes with the dimension values.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class EBMB_L
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Holds Occurrence cast to Equipment and is assigned at the top of EvaluateAssembly. The
    ''' CreateCablePort and EvaluateCablePort methods read its part number and placement matrix, so
    ''' they are valid only after that assignment. ConstructOutputs never reads it.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Takes input slot 1, so the dimension inputs are numbered from 2 upward.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Used mostly through A - B, which sizes the mount boxes and the slot between them, and
    ''' through 2B - A, which is the height of Box2 and TruncatedRectangularPrism1. With the
    ''' defaults, A - B = 0.04445 and 2B - A = 1.26365.
    ''' </summary>
    <InputDouble(2, "DimA", "A", 1.35255)>
    Public DimA As InputDouble
    ''' <summary>
    ''' Gives the Z offsets +B/2 and -B/2 of all six cable ports and the length of Cylinders 2 to 4.
    ''' A value of zero or less drops those cylinders, but the ports are still placed, at Z = 0.
    ''' </summary>
    <InputDouble(3, "DimB", "B", 1.3081)>
    Public DimB As InputDouble
    ''' <summary>
    ''' Scales the Z extent of Box1, Box3 and Box4, their Z offsets of plus and minus 0.35C, and the
    ''' value 0.025C shared by Cylinder1 and TruncatedRectangularPrism2.
    ''' </summary>
    <InputDouble(4, "DimC", "C", 1.353312)>
    Public DimC As InputDouble
    ''' <summary>
    ''' Sets the Y spacing of the mount groups. Groups 2 and 4 are shifted by -D from groups 1 and
    ''' 3, and every mount box is offset by +0.5D inside its group, so with the default 0.3048 the
    ''' boxes centre on Y = +0.1524 and -0.1524.
    ''' </summary>
    <InputDouble(5, "DimD", "D", 0.3048)>
    Public DimD As InputDouble
    ''' <summary>
    ''' Sets the Y extent of Box1 (E) and Box2 (0.8E), the extrusion length 0.3E of Box5 and Box6,
    ''' and two sizes of TruncatedRectangularPrism1. Together with DimF it gives (F - E)/2, which
    ''' feeds Cylinder1 and TruncatedRectangularPrism2.
    ''' </summary>
    <InputDouble(6, "DimE", "E", 0.45466)>
    Public DimE As InputDouble
    ''' <summary>
    ''' Half of this value places Box3 and Box4 at Y = +F/2, Box5 and Box6 at -F/2 and +F/2, and
    ''' Cylinder1 at -F/2. The default half is 0.257556.
    ''' </summary>
    <InputDouble(7, "DimF", "F", 0.515112)>
    Public DimF As InputDouble
    ''' <summary>
    ''' Main X scale: most body shapes are placed and extruded in fractions of G along X. For
    ''' example, Box1 runs from -0.5G to -0.7G, and TruncatedRectangularPrism1 sits at -0.7G.
    ''' </summary>
    <InputDouble(8, "DimG", "G", 0.330962)>
    Public DimG As InputDouble
    ''' <summary>
    ''' Passed halved as the radius argument of Cylinder2 and Cylinder4, and quartered for
    ''' Cylinder3.
    ''' </summary>
    <InputDouble(9, "DimJ", "J", 0.1016)>
    Public DimJ As InputDouble
    ''' <summary>
    ''' X offset -K shared by all six ports and by Cylinders 2 to 4.
    ''' </summary>
    <InputDouble(10, "DimK", "K", 0.1016)>
    Public DimK As InputDouble
    ''' <summary>
    ''' Y offset -L for ports 1 and 2 and Cylinder2, and +L for ports 5 and 6 and Cylinder4. Ports 3
    ''' and 4 sit at Y = 0.
    ''' </summary>
    <InputDouble(11, "DimL", "L", 0.0889)>
    Public DimL As InputDouble
    ''' <summary>
    ''' Used in Box2, which starts at X = M - 1.1G with length M - 0.6G, and as the X origin M - G
    ''' of mount groups 1 and 2.
    ''' </summary>
    <InputDouble(12, "DimM", "G", 0.333502)>
    Public DimM As InputDouble
    ''' <summary>
    ''' Z position N - B/2 of Box5 and Box6.
    ''' </summary>
    <InputDouble(13, "DimN", "N", 1.0541)>
    Public DimN As InputDouble
    ''' <summary>
    ''' Appears only in the Box5 and Box6 Y offsets, where (F - O)/2 + O/2 reduces to F/2, so its
    ''' value does not change where those boxes land.
    ''' </summary>
    <InputDouble(14, "DimO", "O", 0.46736)>
    Public DimO As InputDouble
    ''' <summary>
    ''' Z position P - B/2 of Cylinder1 and TruncatedRectangularPrism2.
    ''' </summary>
    <InputDouble(15, "DimP", "P", 0.758952)>
    Public DimP As InputDouble
    ''' <summary>
    ''' X shift added to -K for port 3, port 4 and Cylinder3. With the defaults their X is -0.1016 +
    ''' 0.034036 = -0.067564.
    ''' </summary>
    <InputDouble(16, "DimV", "Conduit Entry Vertical Distance", 0.034036)>
    Public DimV As InputDouble

    ''' <summary>
    ''' Filled and refreshed by EvaluateAssembly through CreateDatumPoint1 and EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"),
     CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Outputs 2 to 7 hold the cable ports built by the matching CreateCablePortN and
    ''' EvaluateCablePortN pair. The port index passed to each CablePort constructor equals the
    ''' digit in the output name.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort3 As AssemblyOutput
    <AssemblyOutput(5, "CablePort4"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort4 As AssemblyOutput
    <AssemblyOutput(6, "CablePort5"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort5 As AssemblyOutput
    <AssemblyOutput(7, "CablePort6"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort6 As AssemblyOutput

    ''' <summary>
    ''' Receives every shape from ConstructOutputs under a string key. Each key is assigned in
    ''' exactly one place in that method.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Turns rotation angles in radians about X, Y and Z, plus a translation, into a 4x4 transform.
    ''' It first forms a unit quaternion (ww, xx, yy, zz) from half-angle sines and cosines, then
    ''' expands it into the 3x3 rotation at indices 0-2, 4-6 and 8-10. It puts the translation at
    ''' 12-14 and 1 at index 15. The result is returned as Object, so callers either cast it to
    ''' Matrix4X4 or assign it to a Matrix4X4 variable.
    ''' </summary>
    Private Function GetTransformationMatrix( _
        ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' Half-angles are needed because a quaternion encodes a rotation by theta through
        ' cos(theta/2) and sin(theta/2).
        Dim sy As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cy As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sz As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cz As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sx As Double = Math.Sin(eulerAngles.X / 2)
        Dim cx As Double = Math.Cos(eulerAngles.X / 2)
        ' The products cycz and sysz are shared by the X and W components.
        Dim cycz = cy * cz
        Dim sysz = sy * sz
        ' These four lines are the usual conversion of X, Y and Z angles to a quaternion. For a
        ' rotation of pi about Y alone (sy = 1, cy = 0, sx = sz = 0, cx = cz = 1) they give ww =
        ' 0, yy = 1 and xx = zz = 0.
        Dim xx As Double = sx * cycz - cx * sysz
        Dim yy As Double = cx * sy * cz + sx * cy * sz
        Dim zz As Double = cx * cy * sz - sx * sy * cz
        Dim ww As Double = cx * cycz + sx * sysz

        Dim matrix = New Matrix4X4
        ' Each diagonal entry is ww squared plus or minus the other squares. In the pi-about-Y
        ' case, indices 0, 5 and 10 become -1, 1 and -1, so X and Z flip sign while Y is kept. For
        ' pi/2 about Y, ww = yy = 0.7071: indices 0 and 10 become 0, index 2 becomes -1 and index
        ' 8 becomes 1.
        matrix.SetIndexValue(0, ww * ww + xx * xx - yy * yy - zz * zz)
        matrix.SetIndexValue(1, 2 * xx * yy + 2 * ww * zz)
        matrix.SetIndexValue(2, 2 * xx * zz - 2 * ww * yy)
        ' Indices 3, 7 and 11 stay zero, so the matrix holds only rotation and translation.
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, 2 * xx * yy - 2 * ww * zz)
        matrix.SetIndexValue(5, ww * ww - xx * xx + yy * yy - zz * zz)
        matrix.SetIndexValue(6, 2 * yy * zz + 2 * ww * xx)
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, 2 * xx * zz + 2 * ww * yy)
        matrix.SetIndexValue(9, 2 * yy * zz - 2 * ww * xx)
        matrix.SetIndexValue(10, ww * ww - xx * xx - yy * yy + zz * zz)
        matrix.SetIndexValue(11, 0)
        ' Translation fills the last group of four entries. A zero-angle input with zero
        ' translation therefore yields the identity, which ConstructOutputs relies on for
        ' bxOrientMatrix2.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)
        Return matrix
    End Function


    ''' <summary>
    ''' Construct the outputs
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        ' Each shape follows the same steps: choose a local translation and rotation, build the
        ' matrix, multiply a base matrix on the left, build the profile or primitive at the
        ' origin, transform it, and store it. Most shapes are written only when their length or
        ' extrusion depth is positive, so zero or negative sizes leave that output unset. The two
        ' truncated prisms have no such test.
        Try
            ' Only the cylinders and truncated prisms come from this helper. The boxes are built
            ' directly as Projection3d solids.
            Dim oGeomHelper As New SymbolGeometryHelper
            ' Each of these initial matrices is replaced by a GetTransformationMatrix result
            ' before it is used.
            Dim bxOrientMatrix1 As New Matrix4X4
            Dim bxOrientMatrix2 As New Matrix4X4
            Dim bxOrientMatrix3 As New Matrix4X4
            Dim bxOrientMatrix4 As New Matrix4X4
            Dim bxOrientMatrix5 As New Matrix4X4
            Dim bxOrientMatrix6 As New Matrix4X4
            Dim translate As New Vector(0, 0, 0)
            Dim rotate As New Vector(0, 0, 0)
            ' With zero translation and zero angles this is the identity, and it is the left
            ' factor of every body shape below. Changing translate or rotate before this call
            ' would move all body shapes together, but not the mount groups, which use
            ' bxOrientMatrix3 to 6.
            bxOrientMatrix2 = GetTransformationMatrix(translate, rotate)

            Dim points As Collection(Of Position)
            Dim shape As Geometry3d

            ' Rectangles
            ' 1
            If DimG.Value * 0.2 > 0 Then
                ' Box1 is an E by C rectangle in the YZ plane, extruded 0.2G along +X, then turned
                ' pi about Y so the extrusion points to -X, and moved to -0.5G. With G = 0.330962
                ' it spans X = -0.1655 to -0.2317, ending at -0.7G where
                ' TruncatedRectangularPrism1 is placed.
                translate = New Vector(-DimG.Value * 0.5, 0, 0)
                rotate = New Vector(0, Math.PI, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                ' Left-multiplying by the identity base leaves the local transform as it is. The
                ' same step recurs for every body shape.
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                ' Resets the helper's active matrix before each shape, so helper state is the same
                ' whichever shapes were skipped earlier.
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                points = New Collection(Of Position)
                ' The fifth point repeats the first, closing the rectangle so the LineString3d
                ' forms a closed profile in the plane X = 0.
                points.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))
                points.Add(New Position(0, DimE.Value / 2, -DimC.Value / 2, False))
                points.Add(New Position(0, DimE.Value / 2, DimC.Value / 2, False))
                points.Add(New Position(0, -DimE.Value / 2, DimC.Value / 2, False))
                points.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))
                ' The extrusion runs along +X by the tested length. The final True requests a
                ' capped projection.
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimG.Value * 0.2, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Box1") = shape
            End If
            ' 2
            If DimG.Value * 0.4 + DimM.Value - DimG.Value > 0 Then
                ' Box2 starts at X = M - 1.1G with length M - 0.6G, so after the pi flip it ends
                ' at M - 1.1G - (M - 0.6G) = -0.5G and meets Box1. With the defaults it starts at
                ' -0.0306, is 0.1349 long and ends at -0.1655.
                translate = New Vector(-DimG.Value + DimM.Value - DimG.Value * 0.1, 0, 0)
                rotate = New Vector(0, Math.PI, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                points = New Collection(Of Position)
                ' The profile is 0.8E wide and 2B - A tall, with defaults 0.3637 by 1.2637, which
                ' is smaller than Box1's E by C face.
                points.Add(New Position(0, -DimE.Value * 0.8 / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                points.Add(New Position(0, DimE.Value * 0.8 / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                points.Add(New Position(0, DimE.Value * 0.8 / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                points.Add(New Position(0, -DimE.Value * 0.8 / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                points.Add(New Position(0, -DimE.Value * 0.8 / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimG.Value * 0.4 + DimM.Value - DimG.Value, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Box2") = shape
            End If
            ' 3
            If DimG.Value * 0.2 > 0 Then
                ' Box3 and Box4 are 0.25G by 0.15C rectangles extruded 0.2G. A quarter turn about
                ' Z makes the extrusion run along Y, and they sit at Y = 0.5F and Z = +0.35C or
                ' -0.35C. The two boxes differ only in that Z sign.
                translate = New Vector(-DimG.Value * 0.25 / 2 - DimG.Value * 0.5, DimF.Value * 0.5, DimC.Value * 0.35)
                rotate = New Vector(0, 0, (-Math.PI / 2))
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                points = New Collection(Of Position)
                points.Add(New Position(0, -DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                points.Add(New Position(0, DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                points.Add(New Position(0, DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                points.Add(New Position(0, -DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                points.Add(New Position(0, -DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimG.Value * 0.2, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Box3") = shape
            End If
            ' 4
            If DimG.Value * 0.2 > 0 Then
                ' Mirror of Box3 across Z = 0.
                translate = New Vector(-DimG.Value * 0.25 / 2 - DimG.Value * 0.5, DimF.Value * 0.5, -DimC.Value * 0.35)
                rotate = New Vector(0, 0, (-Math.PI / 2))
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                points = New Collection(Of Position)
                points.Add(New Position(0, -DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                points.Add(New Position(0, DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                points.Add(New Position(0, DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                points.Add(New Position(0, -DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                points.Add(New Position(0, -DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimG.Value * 0.2, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Box4") = shape
            End If
            ' 5
            If DimE.Value * 0.3 > 0 Then
                ' Box5 and Box6 are 0.1G by 3(A - B) profiles extruded 0.3E, at Y = -F/2 and +F/2
                ' and Z = N - B/2. Their opposite quarter turns about Z make the extrusions run in
                ' opposite Y directions.
                translate = New Vector(-DimG.Value * 0.1 / 2, -(DimF.Value - DimO.Value) / 2 - DimO.Value / 2, -DimB.Value * 0.5 + DimN.Value)
                rotate = New Vector(0, 0, (Math.PI / 2))
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                points = New Collection(Of Position)
                ' (A - B) * 3 / 2 is the half-height of the profile, 0.066675 with the defaults.
                points.Add(New Position(0, -DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                points.Add(New Position(0, DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                points.Add(New Position(0, DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                points.Add(New Position(0, -DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                points.Add(New Position(0, -DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimE.Value * 0.3, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Box5") = shape
            End If
            ' 6
            If DimE.Value * 0.3 > 0 Then
                ' Same as Box5, with the Y offset and the turn sign reversed.
                translate = New Vector(-DimG.Value * 0.1 / 2, (DimF.Value - DimO.Value) / 2 + DimO.Value / 2, -DimB.Value * 0.5 + DimN.Value)
                rotate = New Vector(0, 0, (-Math.PI / 2))
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                points = New Collection(Of Position)
                points.Add(New Position(0, -DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                points.Add(New Position(0, DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                points.Add(New Position(0, DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                points.Add(New Position(0, -DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                points.Add(New Position(0, -DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimE.Value * 0.3, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Box6") = shape
            End If

            ' Cylinder
            ' 1
            If (DimF.Value - DimE.Value) / 2 + DimE.Value * 0.1 > 0 Then
                ' Cylinder1 gets radius argument 0.025C and length (F - E)/2 + 0.1E, which are
                ' 0.0338 and 0.0757 with the defaults. It is placed at X = 0.025C - 0.5G, Y =
                ' -F/2, Z = P - B/2, the same X and Z as TruncatedRectangularPrism2.
                translate = New Vector(DimC.Value * 0.05 / 2 - DimG.Value * 0.5, -DimF.Value * 0.5, -DimB.Value * 0.5 + DimP.Value)
                rotate = New Vector(0, 0, Math.PI / 2)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' The helper builds the cylinder at its default frame. The quarter turn about Z
                ' above sets the axis direction before the transform moves it.
                shape = oGeomHelper.CreateCylinder(OccurrenceConnection, DimC.Value * 0.05 / 2, (DimF.Value - DimE.Value) / 2 + DimE.Value * 0.1)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Cylinder1") = shape
            End If
            ' 2
            If DimB.Value > 0 Then
                ' Cylinder2 uses exactly the translation and rotation of port 1 in
                ' EvaluateCablePort1, so it sits on that port. Its length B and its test B > 0
                ' match the port's Z = B/2.
                translate = New Vector(-DimK.Value, -DimL.Value, DimB.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' J/2 gives a cylinder of diameter J, 0.1016 with the defaults.
                shape = oGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Cylinder2") = shape
            End If
            ' 3
            If DimB.Value > 0 Then
                ' Cylinder3 shares port 3's frame and gets half the radius argument of the other
                ' two (J/4).
                translate = New Vector(-DimK.Value + DimV.Value, 0, DimB.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                shape = oGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2 / 2, DimB.Value)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Cylinder3") = shape
            End If
            ' 4
            If DimB.Value > 0 Then
                ' Cylinder4 shares port 5's frame. Ports 2, 4 and 6, at Z = -B/2, have no matching
                ' cylinder.
                translate = New Vector(-DimK.Value, DimL.Value, DimB.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)
                shape = oGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Cylinder4") = shape
            End If

            ' Trapezoid
            ' 1
            Dim capped As Boolean = True
            ' TruncatedRectangularPrism1 is always created, with no size test, at X = -0.7G and
            ' flipped pi about Y like Box1.
            translate = New Vector(-DimG.Value * 0.7, 0, 0)
            rotate = New Vector(0, Math.PI, 0)
            bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
            bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
            oGeomHelper.SetActiveMatrix(New Matrix4X4)
            ' The size arguments are 0.7E, 2B - A, 0.6E, 0.9C and depth 0.3G. With the defaults
            ' these are 0.3183, 1.2637, 0.2728, 1.2180 and 0.0993.
            shape = oGeomHelper.CreateTrapezoid(OccurrenceConnection, DimE.Value * 0.7, DimB.Value - (DimA.Value - DimB.Value), DimE.Value * 0.6, DimC.Value * 0.9, DimG.Value * 0.3, capped)
            ' The constant matrix has a single 1 in each of its first three rows and columns, so
            ' it only permutes the helper's X, Y and Z axes. It is the right factor of the
            ' product, and matrix products are not commutative, so swapping the two factors would
            ' give a different placement.
            shape.Transform(bxOrientMatrix1 * New Matrix4X4(New Double() _
                {0, 1, 0, 0, _
                 0, 0, 1, 0, _
                 1, 0, 0, 0, _
                 0, 0, 0, 1}, True) _
             )
            SimplePhysical.Outputs("TruncatedRectangularPrism1") = shape

            ' 2
            capped = True
            ' TruncatedRectangularPrism2 shares Cylinder1's X and Z, and its Y is -F/2 + (F -
            ' E)/4, which is -0.257556 + 0.015113 = -0.242443 with the defaults. It also has no
            ' size test.
            translate = New Vector(DimC.Value * 0.05 / 2 - DimG.Value * 0.5, -DimF.Value * 0.5 - (DimE.Value - DimF.Value) / 4, -DimB.Value * 0.5 + DimP.Value)
            rotate = New Vector(0, Math.PI, 0)
            bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
            bxOrientMatrix1 = bxOrientMatrix2 * bxOrientMatrix1
            oGeomHelper.SetActiveMatrix(New Matrix4X4)
            ' The size arguments are (F - E)/2, 0.025C, (F - E)/2, 0.05C and depth 0.5G + 0.025C.
            ' The same axis permutation is applied afterwards.
            shape = oGeomHelper.CreateTrapezoid(OccurrenceConnection, (DimF.Value - DimE.Value) / 2, DimC.Value * 0.05 / 2, (DimF.Value - DimE.Value) / 2, DimC.Value * 0.05, DimG.Value * 0.5 + DimC.Value * 0.05 / 2, capped)
            shape.Transform(bxOrientMatrix1 * New Matrix4X4(New Double() _
                {0, 1, 0, 0, _
                 0, 0, 1, 0, _
                 1, 0, 0, 0, _
                 0, 0, 0, 1}, True) _
             )
            SimplePhysical.Outputs("TruncatedRectangularPrism2") = shape


            ' Cap Mounting Hole 1
            translate = New Vector(-DimG.Value + DimM.Value, 0, 0)
            rotate = New Vector(0, 0, 0)
            ' Mount group 1 has its base frame at X = M - G with no rotation. Each of the four
            ' groups builds the same three boxes in local coordinates and multiplies by its own
            ' base matrix, bxOrientMatrix3 to 6, instead of the identity used by the body shapes.
            bxOrientMatrix3 = GetTransformationMatrix(translate, rotate)

            ' Box
            ' 1
            If DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0 Then
                ' Mount box 1 is 3(A - B) wide and 0.1G thick, centred at local Y = 0.5D and Z =
                ' B/2 - (A - B)/2, with a quarter turn about Y. The test fails once A - B reaches
                ' 0.15A, that is, when B is at or below 0.85A, and then only boxes 2 and 3 are
                ' drawn.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix3 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                ' The depth is the quantity the test checks, 0.2029 - 0.0445 = 0.1584 with the
                ' defaults.
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount1Box1") = shape
            End If
            ' 2
            If DimA.Value * 0.15 > 0 Then
                ' Mount box 2 is (A - B) wide and centred at Y = 0.5D + (A - B), since -(A - B)/2
                ' + 1.5(A - B) = (A - B), with Z = A/2. It covers the outer third of box 1's
                ' width, from 0.5D + 0.5(A - B) to 0.5D + 1.5(A - B).
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix3 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                ' The depth is 0.15A, which is positive whenever A is.
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount1Box2") = shape
            End If
            ' 3
            If DimA.Value * 0.15 > 0 Then
                ' Mount box 3 mirrors box 2 to Y = 0.5D - (A - B). Box 1 is 0.13335 wide with the
                ' defaults; boxes 2 and 3 each cover a 0.04445 outer third, leaving a 0.04445 gap
                ' over its centre.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix3 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount1Box3") = shape
            End If

            ' Cap Mounting Hole 2
            translate = New Vector(-DimG.Value + DimM.Value, -DimD.Value, 0)
            rotate = New Vector(0, 0, 0)
            ' Mount group 2 is group 1 shifted by -D in Y, so its boxes centre on Y = -0.5D. The
            ' local box code below is the same as group 1's.
            bxOrientMatrix4 = GetTransformationMatrix(translate, rotate)

            ' Box
            ' 1
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0 Then
                ' Same box as Mount1Box1, differing only in the base matrix bxOrientMatrix4.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix4 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount2Box1") = shape
            End If
            ' 2
            If DimA.Value * 0.15 > 0 Then
                ' Same as Mount1Box2 under group 2's base matrix.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix4 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount2Box2") = shape
            End If
            ' 3
            If DimA.Value * 0.15 > 0 Then
                ' Same as Mount1Box3 under group 2's base matrix.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix4 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount2Box3") = shape
            End If

            ' Cap Mounting Hole 3
            translate = New Vector(-DimG.Value * 0.1, 0, 0)
            rotate = New Vector(0, Math.PI, 0)
            ' Groups 3 and 4 sit at X = -0.1G and are turned pi about Y. That maps a local point
            ' (x, y, z) to (-x - 0.1G, y, -z), so the local Z offsets B/2 - (A - B)/2 and A/2 land
            ' on the negative Z side, and the boxes centre on X = -0.05G.
            bxOrientMatrix5 = GetTransformationMatrix(translate, rotate)

            ' Box
            ' 1
            If (DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0 Then
                ' Same box as Mount1Box1 under group 3's flipped base.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix5 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount3Box1") = shape
            End If
            ' 2
            If DimA.Value * 0.15 > 0 Then
                ' Same as Mount1Box2 under group 3's flipped base.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix5 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount3Box2") = shape
            End If
            ' 3
            If DimA.Value * 0.15 > 0 Then
                ' Same as Mount1Box3 under group 3's flipped base.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix5 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount3Box3") = shape
            End If

            ' Cap Mounting Hole 4
            translate = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            rotate = New Vector(0, Math.PI, 0)
            ' Group 4 is group 3 shifted by -D in Y.
            bxOrientMatrix6 = GetTransformationMatrix(translate, rotate)

            ' Box
            ' 1
            If DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0 Then
                ' Same box as Mount1Box1 under group 4's base.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix6 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount4Box1") = shape
            End If
            ' 2
            If DimA.Value * 0.15 > 0 Then
                ' Same as Mount1Box2 under group 4's base.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix6 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount4Box2") = shape
            End If
            ' 3
            If DimA.Value * 0.15 > 0 Then
                ' Same as Mount1Box3 under group 4's base.
                translate = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotate = New Vector(0, Math.PI / 2, 0)
                bxOrientMatrix1 = GetTransformationMatrix(translate, rotate)
                bxOrientMatrix1 = bxOrientMatrix6 * bxOrientMatrix1
                oGeomHelper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                points.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                shape = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                shape.Transform(bxOrientMatrix1)
                SimplePhysical.Outputs("Mount4Box3") = shape
            End If
        Catch e As Exception
            ' A bare Throw rethrows the same exception with its original stack trace. Outputs
            ' stored before the failure are not removed here.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Evaluate the Assembly
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' Order matters: _equipment is set first because every port method reads it, the datum
        ' comes before the ports, and the weight hook runs last. Each output follows the same
        ' rule. It is left alone if the user deleted it, created if it has no object yet, and
        ' otherwise recomputed unless the user has taken control of its behavior.
        Try
            ' DirectCast throws InvalidCastException when Occurrence is not an Equipment, and the
            ' Catch below rethrows it.
            _equipment = DirectCast(Occurrence, Equipment)

            ' Establish datum shape for whole equipment 
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' The output may be deleted on its own only while the user controls its behavior.
                ' Outputs the code keeps recomputing stay tied to the assembly.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' The six port blocks repeat the datum pattern with their own Create and Evaluate
            ' methods. A port the user deleted is skipped on every later evaluation.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            If Not CablePort3.HasBeenDeletedByUser Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                ElseIf Not IsBehaviorControlledByUser(CablePort3.Output) Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If
            If Not CablePort4.HasBeenDeletedByUser Then
                If CablePort4.Output Is Nothing Then
                    CablePort4.Output = CreateCablePort4()
                ElseIf Not IsBehaviorControlledByUser(CablePort4.Output) Then
                    EvaluateCablePort4(CablePort4.Output)
                End If
                CablePort4.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort4.Output)
            End If
            If Not CablePort5.HasBeenDeletedByUser Then
                If CablePort5.Output Is Nothing Then
                    CablePort5.Output = CreateCablePort5()
                ElseIf Not IsBehaviorControlledByUser(CablePort5.Output) Then
                    EvaluateCablePort5(CablePort5.Output)
                End If
                CablePort5.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort5.Output)
            End If
            If Not CablePort6.HasBeenDeletedByUser Then
                If CablePort6.Output Is Nothing Then
                    CablePort6.Output = CreateCablePort6()
                ElseIf Not IsBehaviorControlledByUser(CablePort6.Output) Then
                    EvaluateCablePort6(CablePort6.Output)
                End If
                CablePort6.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort6.Output)
            End If

            ' EvaluateWeightCG has an empty body below, so this call sets no weight or
            ' center-of-gravity values here.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds port 1 for this equipment's part, then runs EvaluateCablePort1 at once so a new port
    ''' already has its location and normal. It is called only when CablePort1 holds no object.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' create the instance of a CablePort
        ' The CablePort constructor has 4 parameters: the first is the Part represented by the port, second is the Port Index, third is the collection of Ports to which the Cable Port is being added, fourth is Conditional flag indicating if we want a definition. Currently, only false is supported.
        Dim cable = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cable.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim portObject = DirectCast(cable, BusinessObject)
        ' Placement logic lives only in EvaluateCablePort1, so first creation and later
        ' re-evaluation produce the same frame.
        EvaluateCablePort1(portObject)

        Return portObject
    End Function

    ''' <summary>
    ''' Recomputes port 1's global frame. The local translation (-K, -L, B/2) and a quarter turn
    ''' about Y become a matrix, which is left-multiplied by the equipment matrix; its origin and X
    ''' axis then give the port location and normal. With the defaults the local origin is (-0.1016,
    ''' -0.0889, 0.65405).
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal portObject As BusinessObject)
        Dim port = DirectCast(portObject, CablePort)

        ' set the port location to the datum shape that defines the port location 
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translate As New Vector(-DimK.Value, -DimL.Value, DimB.Value * 0.5)
        Dim rotate As New Vector(0, Math.PI / 2, 0)

        ' The equipment matrix on the left maps the local port frame into global coordinates, so
        ' ports follow the equipment when it moves or turns. CType is needed because
        ' GetTransformationMatrix returns Object.
        Dim portMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translate, rotate), Matrix4X4)
        port.Location = portMatrix.Origin
        ' Only the X axis of portMatrix is used for the normal; its other axes are not stored on
        ' the port.
        port.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Same steps as CreateCablePort1 with index 2. The cast to BusinessObject refers to the same
    ''' object, so doing it before ReferenceGeometry is set changes nothing.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        ' create the instance of a Cable's Port
        Dim cable = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        Dim portObject = DirectCast(cable, BusinessObject)
        cable.PortConstraint.ReferenceGeometry = CablePort2.Output


        EvaluateCablePort2(portObject)

        Return portObject
    End Function

    ''' <summary>
    ''' Port 2 is port 1 moved to Z = -B/2 with the same rotation, so both normals come from the
    ''' same quarter turn.
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal portObject As BusinessObject)
        Dim port = DirectCast(portObject, CablePort)

        ' The placement type is reassigned on every evaluation, not only at creation.
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translate As New Vector(-DimK.Value, -DimL.Value, -DimB.Value * 0.5)
        Dim rotate As New Vector(0, Math.PI / 2, 0)

        Dim portMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translate, rotate), Matrix4X4)
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Index 3 port, created the same way as the others.
    ''' </summary>
    Private Function CreateCablePort3() As BusinessObject
        ' create the instance of a Cable's Port
        Dim cable = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        Dim portObject = DirectCast(cable, BusinessObject)
        cable.PortConstraint.ReferenceGeometry = CablePort3.Output


        EvaluateCablePort3(portObject)

        Return portObject
    End Function

    Private Sub EvaluateCablePort3(ByVal portObject As BusinessObject)
        Dim port = DirectCast(portObject, CablePort)

        ' the Z axis of the cable nozzle must point outside the body of the equipment; therefore, Rot
        ' includes a rotation of 90 degrees around the Y axis
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        ' Port 3 sits on the centre line Y = 0 at X = V - K and Z = +B/2, which is also
        ' Cylinder3's frame.
        Dim translate As New Vector(-DimK.Value + DimV.Value, 0, DimB.Value * 0.5)
        Dim rotate As New Vector(0, Math.PI / 2, 0)

        Dim portMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translate, rotate), Matrix4X4)
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Index 4 port, created the same way as the others.
    ''' </summary>
    Private Function CreateCablePort4() As BusinessObject
        ' create the instance of a Cable's Port
        Dim cable = New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        Dim portObject = DirectCast(cable, BusinessObject)
        cable.PortConstraint.ReferenceGeometry = CablePort4.Output


        EvaluateCablePort4(portObject)

        Return portObject
    End Function

    Private Sub EvaluateCablePort4(ByVal portObject As BusinessObject)
        Dim port = DirectCast(portObject, CablePort)

        ' the Z axis of the cable nozzle must point outside the body of the equipment; therefore, Rot
        ' includes a rotation of 90 degrees around the Y axis
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        ' Port 4 has port 3's X and Y, with Z = -B/2.
        Dim translate As New Vector(-DimK.Value + DimV.Value, 0, -DimB.Value * 0.5)
        Dim rotate As New Vector(0, Math.PI / 2, 0)

        Dim portMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translate, rotate), Matrix4X4)
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Index 5 port, created the same way as the others.
    ''' </summary>
    Private Function CreateCablePort5() As BusinessObject
        ' create the instance of a Cable's Port
        Dim cable = New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
        Dim portObject = DirectCast(cable, BusinessObject)
        cable.PortConstraint.ReferenceGeometry = CablePort5.Output


        EvaluateCablePort5(portObject)

        Return portObject
    End Function

    Private Sub EvaluateCablePort5(ByVal portObject As BusinessObject)
        Dim port = DirectCast(portObject, CablePort)

        ' the Z axis of the cable nozzle must point outside the body of the equipment; therefore, Rot
        ' includes a rotation of 90 degrees around the Y axis
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        ' Port 5 is port 1 mirrored to Y = +L, the frame Cylinder4 also uses.
        Dim translate As New Vector(-DimK.Value, DimL.Value, DimB.Value * 0.5)
        Dim rotate As New Vector(0, Math.PI / 2, 0)

        Dim portMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translate, rotate), Matrix4X4)
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Index 6 port, created the same way as the others.
    ''' </summary>
    Private Function CreateCablePort6() As BusinessObject
        ' create the instance of a Cable's Port
        Dim cable = New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
        Dim portObject = DirectCast(cable, BusinessObject)
        cable.PortConstraint.ReferenceGeometry = CablePort6.Output


        EvaluateCablePort6(portObject)

        Return portObject
    End Function

    Private Sub EvaluateCablePort6(ByVal portObject As BusinessObject)
        Dim port = DirectCast(portObject, CablePort)

        ' the Z axis of the cable nozzle must point outside the body of the equipment; therefore, Rot
        ' includes a rotation of 90 degrees around the Y axis
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        ' Port 6 sits at Y = +L and Z = -B/2, mirroring port 2 across Y = 0.
        Dim translate As New Vector(-DimK.Value, DimL.Value, -DimB.Value * 0.5)
        Dim rotate As New Vector(0, Math.PI / 2, 0)

        Dim portMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translate, rotate), Matrix4X4)
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum shape at the local origin, with its aspect and axis direction passed as
    ''' cast numbers. It then places the shape through EvaluateDatumPoint1, so creation and
    ''' re-evaluation share one placement.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject

        ' create the instance of the datum shape
        Dim targetPosition = New Position(0, 0, 0)
        Dim point = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), targetPosition, False)

        Dim shapeObject = DirectCast(point, BusinessObject)
        EvaluateDatumPoint1(shapeObject)

        Return shapeObject
    End Function

    ''' <summary>
    ''' Keeps the datum point at (0, 0, 0) relative to the equipment. It runs on every evaluation in
    ''' which the user does not control the datum, so any offset is reset to the origin then.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal shapeObject As BusinessObject)

        ' The business object is the datum shape created
        Dim point = DirectCast(shapeObject, GenericShape)

        ' move the datum shape to the desired location
        Dim location = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(point, location)

    End Sub

    ''' <summary>
    ''' Thin wrapper over Math.Atan that returns radians in the open range -pi/2 to pi/2; for
    ''' example, an input of 1 gives pi/4.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    ' ----------------------------------------------------
    ' Function name:     EvaluateWeightCG
    '
    ' Abstract:          Part may implement the ICustomWeightCG interface to provide the equipment 
    '                      custom weight and center of gravity information to be used in weight reports.
    ' ----------------------------------------------------    
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

    ''' <summary>
    ''' Plain record of pipe port properties copied from a PipePortDef. The constructor is its only
    ''' logic.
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
        ''' Copies each definition value one to one, except FlangeProjection and SeatingDepth. Those
        ''' take the combined definition values when TerminationClass is 5 and are zero for every
        ''' other class.
        ''' </summary>
        Public Sub New(ByVal portDef As PipePortDef)
            Me.EndPractice = portDef.EndPractice
            Me.EndPreparation = portDef.EndPreparation
            Me.EndStandard = portDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = portDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = portDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = portDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = portDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection & SeatingDepth are queried from equipment & not from part data as they vary for same Termination Type
            '   Hence avoid running into mandatory property error
            If portDef.TerminationClass = 5 Then
                Me.FlangeProjection = portDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = portDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            ' FlowDirection is converted with CInt and then widened to the Long field.
            Me.FlowDirection = CInt(portDef.FlowDirection)
            Me.ID = portDef.Id
            Me.LinerThicknessAtFaceOfFlange = portDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = portDef.LinerThicknessAtInsideDiameter
            ' The nominal diameter is split into its numeric size and its unit text.
            Me.NPD = portDef.NPD.Size
            Me.NPDUnitType = portDef.NPD.Units
            Me.PipingInsideDiameter = portDef.PipingInsideDiameter
            Me.PipingOutsideDiameter = portDef.PipingOutsideDiameter
            Me.PipingPointBasis = portDef.PipingPointBasis
            Me.PortIndex = portDef.PortIndex
            Me.PressureRating = portDef.PressureRating
            Me.RaisedFaceOrSocketDiameter = portDef.RaisedFaceOrSocketDiameter
            Me.RatingPractice = portDef.RatingPractice
            Me.ReinforcedWallThickness = portDef.ReinforcedWallThickness
            Me.SchedulePractice = portDef.SchedulePractice
            Me.ScheduleThickness = portDef.ScheduleThickness
            Me.SeatingOrGrooveOrSocketDepth = portDef.SeatingOrGrooveOrSocketDepth
            Me.TerminationClass = portDef.TerminationClass
            Me.TerminationSubClass = portDef.TerminationSubClass
            Me.WallThicknessOrGrooveSetback = portDef.WallThicknessOrGrooveSetback
        End Sub
    End Class

End Class
