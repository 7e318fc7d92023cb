' Builds a parametric equipment symbol from seven catalog inputs. ConstructOutputs draws the
' physical aspect from capped extruded boxes, cylinders, revolved rings and trapezoids, and
' EvaluateAssembly keeps one datum point and two cable ports in place. Each solid is modelled
' about the local origin and then moved by a 4x4 matrix that GetTransformationMatrix builds from a
' translation and three Euler angles. Body parts share transformationMatrix1, an overall offset,
' and transformationMatrix2, a rotation by DimRotAngle about X. The two bracket sets use a side
' offset at plus or minus DimMLLA_OW_B/2 in place of that rotation. EvaluateAssembly must assign
' _equipment before any port method runs, because those methods read the part number and placement
' matrix from it.
Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The output set is variable because 14 of the 18 physical outputs written in ConstructOutputs are
''' assigned only when a size guard is positive, so which named outputs exist depends on the input
''' values.
''' </summary>
<VariableOutputs()>
<CacheOption(CacheOptionType.CacheNonDBdata)>
<SymbolVersion("1.0.0.0")>
Public Class LLA_OW

    Inherits EquipmentAssemblyDefinition

    Implements ICustomWeightCG


    ''' <summary>
    ''' Holds the occurrence cast to Equipment. EvaluateAssembly sets it first, and
    ''' CreateCablePort1/2 and EvaluateCablePort1/2 read it, so they must not run before that
    ''' assignment.
    ''' </summary>
    Private _equipment As Equipment

#Region "Inputs"

    ''' <summary>
    ''' The attribute indexes give each input's position in the symbol's input list: 1 for the
    ''' catalog part, then 2 through 7 for the doubles below, so any new input needs the next free
    ''' index.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Overall length along local X. The end terminals sit at x = plus or minus A/2, and so do the
    ''' two cable ports. The body length L is derived from it (0.630016 with the defaults).
    ''' </summary>
    <InputDouble(2, "DimMLLA_A", "Length", 0.719582)>
    Public DimMLLA_A As InputDouble

    ''' <summary>
    ''' Drives nearly every other size through fixed fractions. With the default 0.06858, H/1.8 =
    ''' 0.0381, H/1.5 = 0.04572, H/8 = 0.0085725 and H/9 = 0.00762. A zero or negative value fails
    ''' every H-based guard, so those outputs are not produced.
    ''' </summary>
    <InputDouble(3, "DimMLLA_H", "Height", 0.06858)>
    Public DimMLLA_H As InputDouble

    ''' <summary>
    ''' Spacing of the two bracket sets, which transformationMatrix3 and transformationMatrix4 place
    ''' at x = -B/2 and +B/2 (plus or minus 0.33401 with the default).
    ''' </summary>
    <InputDouble(4, "DimMLLA_OW_B", "B", 0.66802)>
    Public DimMLLA_OW_B As InputDouble

    ''' <summary>
    ''' Lowers transformationMatrix1 by its full value, so the whole symbol drops as it grows. It
    ''' also feeds the heights of Bolt2, the trapezoids and the cable ports.
    ''' </summary>
    <InputDouble(5, "DimMLLA_OW_H", "H", 0.20574)>
    Public DimMLLA_OW_H As InputDouble

    ''' <summary>
    ''' Width along local Y: the first body box uses W, the second W/1.75, and the LED boxes W/1.4.
    ''' transformationMatrix1 also shifts everything by -W/2 - H/8 in Y.
    ''' </summary>
    <InputDouble(6, "DimMLLA_W", "Width", 0.157988)>
    Public DimMLLA_W As InputDouble

    ''' <summary>
    ''' Used as radians because it goes straight into Math.Sin and Math.Cos. It is applied negated
    ''' about X through transformationMatrix2, and only to the body, LED and terminal parts, not to
    ''' the brackets or ports.
    ''' </summary>
    <InputDouble(7, "DimRotAngle", "LED Rotation Angle", 0.0)>
    Public DimRotAngle As InputDouble

#End Region

#Region "Outputs"

    ' -------------------------------------------------------------------------------------------------
    ' default representation - symbol physical aspect
    ' -------------------------------------------------------------------------------------------------

    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE")>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Placement and normal come from EvaluateCablePort1 at the +A/2 end, not from any geometry in
    ''' ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.lsedUnMapped Or CustomPropertyStatus.lsedUndefined)>
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Mirror of CablePort1 at the -A/2 end, placed by EvaluateCablePort2.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.lsedUnMapped Or CustomPropertyStatus.lsedUndefined)>
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs fills this aspect through its Outputs collection keyed by name. Each key
    ''' ("Body", "Terminal2", "Offset6" and so on) is written at most once per run, so a renamed key
    ''' becomes a different output.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

#End Region
    ''' <summary>
    ''' Returns a 4x4 transform whose rotation comes from the X, Y and Z Euler angles in radians and
    ''' whose translation is copied unchanged. No return type is declared, so the result is Object,
    ''' and callers rely on Option Strict Off to assign it to Matrix4X4 or multiply it implicitly.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Half angles are needed because the angles are first turned into a unit quaternion, and
        ' each component is a product of sines and cosines of half the rotation.
        Dim SinY = Math.Sin(eulerAngles.Y / 2)
        Dim CosY = Math.Cos(eulerAngles.Y / 2)

        Dim SinZ = Math.Sin(eulerAngles.Z / 2)
        Dim CosZ = Math.Cos(eulerAngles.Z / 2)

        Dim SinX = Math.Sin(eulerAngles.X / 2)
        Dim CosX = Math.Cos(eulerAngles.X / 2)

        ' These two products occur in both the x and w terms, so they are computed once.
        Dim CCC = CosY * CosZ
        Dim SSS = SinY * SinZ


        Dim w, x, y, z As Double
        ' Standard roll-pitch-yaw to quaternion conversion. With all angles zero, the sines are 0
        ' and the cosines 1, giving w = 1 and x = y = z = 0, which leaves an identity rotation
        ' below.
        x = SinX * CCC - CosX * SSS
        y = CosX * SinY * CosZ + SinX * CosY * SinZ
        z = CosX * CosY * SinZ - SinX * SinY * CosZ
        w = CosX * CCC + SinX * SSS


        Dim transform As New Matrix4X4

        ' Indexes 0-2, 4-6 and 8-10 take the 3x3 rotation expanded from the quaternion. For
        ' eulerAngles (0, PI, 0), y = 1 and w = x = z = 0, so index 0 = -1, index 5 = 1 and index
        ' 10 = -1, flipping X and Z. That is how the mirrored terminals are made.
        transform.SetIndexValue(0, w * w + x * x - y * y - z * z)
        transform.SetIndexValue(1, 2 * x * y + 2 * w * z)
        transform.SetIndexValue(2, 2 * x * z - 2 * w * y)
        transform.SetIndexValue(3, 0.0)
        ' For a Z angle of -PI/2, z = w magnitude 0.7071 with opposite signs. Index 1 becomes -1,
        ' index 4 becomes +1, and indexes 0 and 5 become 0, swapping the X and Y directions; the
        ' bolts use this.
        transform.SetIndexValue(4, 2 * x * y - 2 * w * z)
        transform.SetIndexValue(5, w * w - x * x + y * y - z * z)
        transform.SetIndexValue(6, 2 * y * z + 2 * w * x)
        transform.SetIndexValue(7, 0.0)
        transform.SetIndexValue(8, 2 * x * z + 2 * w * y)
        transform.SetIndexValue(9, 2 * y * z - 2 * w * x)
        transform.SetIndexValue(10, w * w - x * x - y * y + z * z)
        transform.SetIndexValue(11, 0.0)
        ' The translation fills 12-14 and 15 is 1, so the offset is not affected by this matrix's
        ' own rotation. Only matrices multiplied on the left move or turn it.
        transform.SetIndexValue(12, translation.X)
        transform.SetIndexValue(13, translation.Y)
        transform.SetIndexValue(14, translation.Z)
        transform.SetIndexValue(15, 1.0)

        Return transform

    End Function

    ' ---------------------------------------------------------------------------------------------------------------
    '   ConstructOutputs method is called by SmartPlant Design Data when this part is to generate custom outputs.
    ' ---------------------------------------------------------------------------------------------------------------
    Protected Overrides Sub ConstructOutputs()

        ' Any exception from geometry creation goes to the Catch at the end, which rethrows it.
        Try

            ' One helper serves every cylinder and trapezoid. Its active matrix is reset before
            ' each use, so a solid's placement comes only from its own Transform call.
            Dim geomHelper As New SymbolGeometryHelper
            Dim TranlationXYZ As Vector
            Dim RotationXYZ As Vector

            ' Roles, as assigned below: transformationMatrix1 is the shared offset,
            ' transformationMatrix2 the DimRotAngle rotation, transformationMatrix3 and
            ' transformationMatrix4 the left and right bracket offsets, and transformationMatrix
            ' is rebuilt for each solid.
            Dim transformationMatrix As New Matrix4X4
            Dim transformationMatrix1 As New Matrix4X4
            Dim transformationMatrix2 As New Matrix4X4
            Dim transformationMatrix3 As New Matrix4X4
            Dim transformationMatrix4 As New Matrix4X4

            ' The grouped height term (H/1.8) + ((H - H/1.8) - (H - H/1.5)) reduces to H/1.5,
            ' which recurs throughout. With the defaults the offset is Y = -0.078994 - 0.0085725 =
            ' -0.0875665 and Z = 0.02286 + 0.02286 - 0.20574 + 0.016116 = -0.143904.
            TranlationXYZ = New Vector(0, -DimMLLA_W.Value / 2 - (DimMLLA_H.Value / 8), ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2 + (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) - DimMLLA_OW_H.Value + (DimMLLA_H.Value / 8 * 1.88))
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix1 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, 0, 0)
            ' Rotation about X only, by minus the input angle. The zero translation means parts
            ' turn about the local origin before transformationMatrix1 shifts them.
            RotationXYZ = New Vector(-DimRotAngle.Value, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            '---------------------------------------------------------------------------
            'Housing Top
            '---------------------------------------------------------------------------

            If (DimMLLA_A.Value - (DimMLLA_H.Value / 1.7 * 2) - ((DimMLLA_A.Value - (DimMLLA_A.Value / 1.08)) / 12 * 2) > 0) Then

                ' The body length is L = A - 2*H/1.7 - 2*(A - A/1.08)/12; with the defaults,
                ' 0.719582 - 0.080682 - 0.008884 = 0.630016. Starting the profile at x = -L/2
                ' centres the extrusion on the origin, and Z = -H/18 = -0.00381 drops it slightly.
                TranlationXYZ = New Vector(-(DimMLLA_A.Value - (DimMLLA_H.Value / 1.7 * 2) - ((DimMLLA_A.Value - (DimMLLA_A.Value / 1.08)) / 12 * 2)) / 2, 0, -DimMLLA_H.Value / 18)
                RotationXYZ = New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                ' Every body part is placed by transformationMatrix1 * transformationMatrix2 *
                ' local. Its own offset is applied inside the DimRotAngle rotation, and the shared
                ' offset is applied last. Changing the order would swing parts about a different
                ' point.
                transformationMatrix = transformationMatrix2 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                ' Resets the helper's active matrix so that nothing from an earlier part carries
                ' over.
                geomHelper.SetActiveMatrix(New Matrix4X4)

                Dim pointCollection As Collection(Of Position) = New Collection(Of Position)
                ' Rectangle W wide and H/1.8 high in the YZ plane at x = 0, centred on the origin.
                ' The first corner is repeated as the fifth point so the line string closes before
                ' extrusion.
                pointCollection.Add(New Position(0, -DimMLLA_W.Value / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                pointCollection.Add(New Position(0, DimMLLA_W.Value / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                pointCollection.Add(New Position(0, DimMLLA_W.Value / 2, DimMLLA_H.Value / 1.8 / 2, False))
                pointCollection.Add(New Position(0, -DimMLLA_W.Value / 2, DimMLLA_H.Value / 1.8 / 2, False))
                pointCollection.Add(New Position(0, -DimMLLA_W.Value / 2, -(DimMLLA_H.Value / 1.8) / 2, False))

                Dim lineString = New LineString3d(pointCollection)
                ' Extruded along +X by the same L used for the start offset, so the box runs from
                ' -L/2 to +L/2. The final True argument requests a capped, closed solid.
                Dim projection As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_A.Value - (DimMLLA_H.Value / 1.7 * 2) - ((DimMLLA_A.Value - (DimMLLA_A.Value / 1.08)) / 12 * 2), True)

                ' Moves the solid from its construction position to its placed position.
                projection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Body") = projection


                '---------------------------------------------------------------------------
                'Housing Bottom
                '---------------------------------------------------------------------------

            End If
            ' Same guard as the first box because the second box uses the same length L; if L <=
            ' 0, neither is drawn.
            If (DimMLLA_A.Value - (DimMLLA_H.Value / 1.7 * 2) - ((DimMLLA_A.Value - (DimMLLA_A.Value / 1.08)) / 12 * 2) > 0) Then

                ' Z works out to H/18 + H/3.6 - H/18 = 0.01905. The first box spans -0.02286 to
                ' 0.01524 and this one, H/9 = 0.00762 high, spans 0.01524 to 0.02286, so the two
                ' faces meet exactly.
                TranlationXYZ = New Vector(-(DimMLLA_A.Value - (DimMLLA_H.Value / 1.7 * 2) - ((DimMLLA_A.Value - (DimMLLA_A.Value / 1.08)) / 12 * 2)) / 2, 0, ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2) + (DimMLLA_H.Value / 1.8 / 2) - (DimMLLA_H.Value / 18))
                RotationXYZ = New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix2 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)

                Dim pointCollection As Collection(Of Position) = New Collection(Of Position)
                ' The height term H - H/1.8 - (H - H/1.5) equals H/9 (0.00762 by default). The
                ' width is W/1.75 (0.090279), so this box is narrower than the first.
                pointCollection.Add(New Position(0, -(DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2, False))
                pointCollection.Add(New Position(0, (DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2, False))
                pointCollection.Add(New Position(0, DimMLLA_W.Value / 1.75 / 2, ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2), False))
                pointCollection.Add(New Position(0, -(DimMLLA_W.Value / 1.75) / 2, ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2), False))
                pointCollection.Add(New Position(0, -(DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2, False))

                Dim lineString = New LineString3d(pointCollection)
                Dim projection As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_A.Value - (DimMLLA_H.Value / 1.7 * 2) - ((DimMLLA_A.Value - (DimMLLA_A.Value / 1.08)) / 12 * 2), True)

                projection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Body2") = projection

            End If

            '---------------------------------------------------------------------------
            'LED Housing
            '---------------------------------------------------------------------------

            If (DimMLLA_H.Value * 1.8 > 0) Then

                ' X start = -1.8H + A/2 - 1.5H/1.7. With the defaults that is 0.175835, so after
                ' its 0.123444 extrusion it ends at A/2 - 1.5H/1.7 = 0.299279. Z = -0.00762 -
                ' 0.01905 - 0.00381 = -0.03048, hanging it just under the first box's lower face
                ' at -0.02286.
                TranlationXYZ = New Vector(-DimMLLA_H.Value * 1.8 + (DimMLLA_A.Value / 2) - (DimMLLA_H.Value / 1.7 * 1.5), 0, -((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 1.5) / 2 - (DimMLLA_H.Value / 1.8) / 2 - (DimMLLA_H.Value / 18))
                RotationXYZ = New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix2 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)

                Dim pointCollection As Collection(Of Position) = New Collection(Of Position)
                ' Height (H - H/1.5)/1.5 = H/4.5 (0.01524 by default) and width W/1.4 (0.112849),
                ' centred on the origin.
                pointCollection.Add(New Position(0, -(DimMLLA_W.Value / 1.4) / 2, -((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 1.5) / 2, False))
                pointCollection.Add(New Position(0, (DimMLLA_W.Value / 1.4) / 2, -((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 1.5) / 2, False))
                pointCollection.Add(New Position(0, (DimMLLA_W.Value / 1.4) / 2, (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 1.5 / 2, False))
                pointCollection.Add(New Position(0, -(DimMLLA_W.Value / 1.4) / 2, (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 1.5 / 2, False))
                pointCollection.Add(New Position(0, -(DimMLLA_W.Value / 1.4) / 2, -((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 1.5) / 2, False))

                Dim lineString = New LineString3d(pointCollection)
                ' The extrusion length matches the guard value 1.8H, so the guard only excludes a
                ' non-positive H.
                Dim projection As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_H.Value * 1.8, True)

                projection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Housing") = projection

            End If

            '---------------------------------------------------------------------------
            'LED
            '---------------------------------------------------------------------------

            If (DimMLLA_A.Value - (DimMLLA_H.Value * 1.8 * 2.3) > 0) Then

                ' Starts at -A/2 + 1.5H/1.7 = -0.299279, symmetric with the previous box's far
                ' end. The length A - 4.14H (0.435661) ends it at 0.136382, leaving a gap before
                ' that box. Z = -0.01143 - 0.01905 - 0.00381 = -0.03429, so its H/3 height spans
                ' -0.04572 to -0.02286.
                TranlationXYZ = New Vector(-DimMLLA_A.Value / 2 + (DimMLLA_H.Value / 1.7 * 1.5), 0, -(DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 2 - (DimMLLA_H.Value / 1.8) / 2 - (DimMLLA_H.Value / 18))
                RotationXYZ = New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix2 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)

                Dim pointCollection As Collection(Of Position) = New Collection(Of Position)
                pointCollection.Add(New Position(0, -(DimMLLA_W.Value / 1.4) / 2, -(DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 2, False))
                pointCollection.Add(New Position(0, (DimMLLA_W.Value / 1.4) / 2, -(DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 2, False))
                pointCollection.Add(New Position(0, (DimMLLA_W.Value / 1.4) / 2, (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 2, False))
                pointCollection.Add(New Position(0, -(DimMLLA_W.Value / 1.4) / 2, (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 2, False))
                pointCollection.Add(New Position(0, -(DimMLLA_W.Value / 1.4) / 2, -(DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) / 2, False))

                Dim lineString = New LineString3d(pointCollection)
                ' The guard above equals this length being positive, so this box disappears once A
                ' <= 4.14H.
                Dim projection As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_A.Value - (DimMLLA_H.Value * 1.8 * 2.3), True)

                projection.Transform(transformationMatrix)

                SimplePhysical.Outputs("LED") = projection

            End If

            '---------------------------------------------------------------------------
            'Terminal Top Right
            '---------------------------------------------------------------------------

            If (((DimMLLA_A.Value - (DimMLLA_A.Value / 1.15)) / 14) > 0) Then

                ' Sits at the +X end of the first body box (x = L/2 = 0.315008 by default) with no
                ' rotation of its own.
                TranlationXYZ = New Vector(((DimMLLA_A.Value - (DimMLLA_H.Value / 1.7 * 2) - ((DimMLLA_A.Value - (DimMLLA_A.Value / 1.08)) / 12 * 2)) / 2), 0, 0)
                RotationXYZ = New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix2 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)
                ' Built at the origin with radius (H/1.5)/2 = H/3 (0.02286) and length (A -
                ' A/1.15)/14 (about 0.0067 by default); the guard tests that length.
                Dim Projection1 As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2, (DimMLLA_A.Value - (DimMLLA_A.Value / 1.15)) / 14)
                Projection1.Transform(transformationMatrix)
                SimplePhysical.Outputs("Terminal") = Projection1

            End If


            '---------------------------------------------------------------------------
            'Terminal Right
            '---------------------------------------------------------------------------

            If (DimMLLA_H.Value / 1.7 > 0) Then

                ' Placed at the very end x = A/2. The Y angle of PI makes it the mirror image of
                ' the unrotated terminal at -A/2, so the pair extend the same way relative to
                ' their own ends.
                TranlationXYZ = New Vector(DimMLLA_A.Value / 2, 0, 0)
                RotationXYZ = New Vector(0, Math.PI, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix2 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)
                ' Radius H/1.5/1.5/2 = H/4.5 (0.01524) and length H/1.7 (0.040341); the guard is
                ' positive exactly when H > 0.
                Dim Projection1 As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2, DimMLLA_H.Value / 1.7)
                Projection1.Transform(transformationMatrix)
                SimplePhysical.Outputs("Terminal2") = Projection1

            End If

            '---------------------------------------------------------------------------
            'Terminal Top Left
            '---------------------------------------------------------------------------

            If (((DimMLLA_A.Value - (DimMLLA_A.Value / 1.15)) / 14) > 0) Then

                ' Mirrors the terminal at +L/2: same size, placed at -L/2 and flipped by PI about
                ' Y.
                TranlationXYZ = New Vector(-(DimMLLA_A.Value - (DimMLLA_H.Value / 1.7 * 2) - ((DimMLLA_A.Value - (DimMLLA_A.Value / 1.08)) / 12 * 2)) / 2, 0, 0)
                RotationXYZ = New Vector(0, Math.PI, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix2 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)
                Dim Projection1 As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2, (DimMLLA_A.Value - (DimMLLA_A.Value / 1.15)) / 14)
                Projection1.Transform(transformationMatrix)
                SimplePhysical.Outputs("Terminal3") = Projection1

            End If

            '---------------------------------------------------------------------------
            'Terminal Left
            '---------------------------------------------------------------------------

            If (DimMLLA_H.Value / 1.7 > 0) Then

                ' Unrotated counterpart of the flipped terminal at +A/2.
                TranlationXYZ = New Vector(-DimMLLA_A.Value / 2, 0, 0)
                RotationXYZ = New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix2 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)
                Dim Projection1 As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2, DimMLLA_H.Value / 1.7)
                Projection1.Transform(transformationMatrix)
                SimplePhysical.Outputs("Terminal4") = Projection1

            End If

            '---------------------------------------------------------------------------
            'offfset
            '---------------------------------------------------------------------------


            TranlationXYZ = New Vector(-DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            ' Left bracket frame at x = -OW_B/2, raised by (H/1.5)/1.5/1.55*1.162 (0.022850 by
            ' default). Bracket parts use transformationMatrix1 * transformationMatrix3 * local,
            ' so DimRotAngle does not turn them.
            transformationMatrix3 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            If (DimMLLA_H.Value / 6 > 0) Then

                ' Local offset Y = -H/4, Z = -(H/1.5)/1.5/2 - (H/1.5)/6 = -0.01524 - 0.00762 =
                ' -0.02286. The Z angle of -PI/2 swaps the X and Y directions before that offset
                ' is applied.
                TranlationXYZ = New Vector(0, -DimMLLA_H.Value / 4, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 6)
                RotationXYZ = New Vector(0, 0, -Math.PI / 2)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix3 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)

                ' Radius H/16 (0.004286) and length H/6 (0.01143), the value the guard tests.
                Dim Projection1 As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 6)
                Projection1.Transform(transformationMatrix)
                SimplePhysical.Outputs("Bolt") = Projection1

            End If

            If (DimMLLA_H.Value / 8 > 0) Then

                ' Local Y = W/2 + H/8 exactly cancels transformationMatrix1's Y offset, because
                ' neither transformationMatrix1 nor transformationMatrix3 rotates, so this part
                ' lands at Y = 0. Z = -H + OW_H/1.085.
                TranlationXYZ = New Vector(0, DimMLLA_W.Value / 2 + (DimMLLA_H.Value / 8), -DimMLLA_H.Value + (DimMLLA_OW_H.Value / 1.085))
                RotationXYZ = New Vector(0, 0, -Math.PI / 2)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix3 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix


                geomHelper.SetActiveMatrix(New Matrix4X4)
                Dim Projection1 As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 8)
                Projection1.Transform(transformationMatrix)
                SimplePhysical.Outputs("Bolt2") = Projection1

            End If

            If (DimMLLA_H.Value / 4 > 0) Then

                ' Offset (-H/8, H/1.7, 0.8H) and a fixed tilt about X given directly in radians,
                ' so it stays constant for every input.
                TranlationXYZ = New Vector(-(DimMLLA_H.Value / 4) / 2, DimMLLA_H.Value / 1.7, DimMLLA_H.Value * 3.2 / 4)
                RotationXYZ = New Vector(-0.6108652381980153, 0, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix3 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)

                Dim pointCollection As Collection(Of Position) = New Collection(Of Position)
                ' Strip H/8 wide (0.0085725) and 2.15H tall (0.147447) in the YZ plane, centred on
                ' the origin.
                pointCollection.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value * 2.15) / 2, False))
                pointCollection.Add(New Position(0, (DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value * 2.15) / 2, False))
                pointCollection.Add(New Position(0, (DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value * 2.15) / 2, False))
                pointCollection.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value * 2.15) / 2, False))
                pointCollection.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value * 2.15) / 2, False))

                Dim lineString = New LineString3d(pointCollection)
                ' The extrusion length H/4 starts at local x = -H/8 from the translation above, so
                ' the strip is centred on its bracket's X position.
                Dim projection As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_H.Value / 4, True)

                projection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Offset") = projection

            End If

            Dim isDBdata As Boolean = True
            ' The Y offset is the negative of the revolution axis's distance from the origin
            ' (0.019665 by default), which brings the ring's axis back onto the local origin. The
            ' Y angle of PI/2 lays the axis, Z before the turn, along the X direction. Z equals
            ' the Bolt offset, -0.02286.
            TranlationXYZ = New Vector(0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55), -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 6)
            RotationXYZ = New Vector(0, Math.PI / 2, 0)
            transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
            transformationMatrix = transformationMatrix3 * transformationMatrix
            transformationMatrix = transformationMatrix1 * transformationMatrix

            geomHelper.SetActiveMatrix(New Matrix4X4)

            Dim pointCollection2 As Collection(Of Position) = New Collection(Of Position)
            ' Rectangle H/8 wide in Y and H/4 tall in Z, centred on the origin. Revolved about an
            ' axis at y = 0.019665, it sweeps a ring.
            pointCollection2.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value / 4) / 2))
            pointCollection2.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value / 4) / 2))
            pointCollection2.Add(New Position(0, (DimMLLA_H.Value / 8) / 2, DimMLLA_H.Value / 4 / 2))
            pointCollection2.Add(New Position(0, (DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value / 4) / 2))
            pointCollection2.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value / 4) / 2))


            Dim lineString2 = New LineString3d(pointCollection2)
            ' Full 2*PI revolution about a Z-parallel axis through (0, (H/1.5)/1.5/1.55, 0). With
            ' the defaults the rectangle lies 0.015379 to 0.023951 from the axis, giving a capped
            ' ring of that inner and outer radius and H/4 (0.017145) high. This output has no
            ' guard.
            Dim geomout As Geometry3d = New Revolution3d(lineString2, New Vector(0, 0, 1), New Position(0, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55, 0), 2 * Math.PI, True)

            geomout.Transform(transformationMatrix)
            SimplePhysical.Outputs("Offset2") = geomout


            Dim isDBdata1 As Boolean = True
            ' Y = -H/16 + W/2 + H/8 leaves a net -H/16 after transformationMatrix1's Y offset; Z =
            ' -H + OW_H. This output is also unguarded.
            TranlationXYZ = New Vector(0, -(DimMLLA_H.Value / 8) / 2 + (DimMLLA_W.Value / 2) + (DimMLLA_H.Value / 8), -DimMLLA_H.Value + DimMLLA_OW_H.Value)
            RotationXYZ = New Vector(0, Math.PI / 2, 0)
            transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
            transformationMatrix = transformationMatrix3 * transformationMatrix
            transformationMatrix = transformationMatrix1 * transformationMatrix


            geomHelper.SetActiveMatrix(New Matrix4X4)
            geomout = geomHelper.CreateTrapezoid(Me.OccurrenceConnection, DimMLLA_H.Value / 8, DimMLLA_H.Value / 4 * 2, DimMLLA_H.Value / 8, DimMLLA_H.Value / 4, DimMLLA_H.Value / 4 * 2, isDBdata1)

            ' The literal matrix has one 1 in each row and column with none on the diagonal, so it
            ' cycles the helper's X, Y and Z axes. Being multiplied on the right, it reorients the
            ' trapezoid before the bracket placement applies.
            geomout.Transform(transformationMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("Offset3") = geomout

            TranlationXYZ = New Vector(DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            ' Right bracket frame, identical to transformationMatrix3 except X = +OW_B/2.
            transformationMatrix4 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            If (DimMLLA_H.Value / 6 > 0) Then

                ' From here to Offset6 the left bracket's five parts are repeated with the same
                ' local placements and sizes. Only transformationMatrix4 replaces
                ' transformationMatrix3, so any change to one bracket must be made to both to keep
                ' them symmetric.
                TranlationXYZ = New Vector(0, -DimMLLA_H.Value / 4, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 6)
                RotationXYZ = New Vector(0, 0, -Math.PI / 2)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix4 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)

                Dim Projection1 As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 6)
                Projection1.Transform(transformationMatrix)
                SimplePhysical.Outputs("Bolt3") = Projection1

            End If

            If (DimMLLA_H.Value / 8 > 0) Then

                TranlationXYZ = New Vector(0, DimMLLA_W.Value / 2 + (DimMLLA_H.Value / 8), -DimMLLA_H.Value + (DimMLLA_OW_H.Value / 1.085))
                RotationXYZ = New Vector(0, 0, -Math.PI / 2)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix4 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)
                Dim Projection1 As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 8 / 2, DimMLLA_H.Value / 8)
                Projection1.Transform(transformationMatrix)
                SimplePhysical.Outputs("Bolt4") = Projection1

            End If

            If (DimMLLA_H.Value / 4 > 0) Then

                TranlationXYZ = New Vector(-(DimMLLA_H.Value / 4) / 2, DimMLLA_H.Value / 1.7, DimMLLA_H.Value * 3.2 / 4)
                RotationXYZ = New Vector(-0.6108652381980153, 0, 0)
                transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
                transformationMatrix = transformationMatrix4 * transformationMatrix
                transformationMatrix = transformationMatrix1 * transformationMatrix

                geomHelper.SetActiveMatrix(New Matrix4X4)

                Dim pointCollection As Collection(Of Position) = New Collection(Of Position)
                pointCollection.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value * 2.15) / 2, False))
                pointCollection.Add(New Position(0, (DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value * 2.15) / 2, False))
                pointCollection.Add(New Position(0, (DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value * 2.15) / 2, False))
                pointCollection.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value * 2.15) / 2, False))
                pointCollection.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value * 2.15) / 2, False))
                Dim lineString = New LineString3d(pointCollection)
                Dim projection As Geometry3d = New Projection3d(lineString, New Vector(1, 0, 0), DimMLLA_H.Value / 4, True)

                projection.Transform(transformationMatrix)
                SimplePhysical.Outputs("Offset4") = projection

            End If

            Dim isDBdata2 As Boolean = True
            TranlationXYZ = New Vector(0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55), -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 6)
            RotationXYZ = New Vector(0, Math.PI / 2, 0)
            transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
            transformationMatrix = transformationMatrix4 * transformationMatrix
            transformationMatrix = transformationMatrix1 * transformationMatrix

            geomHelper.SetActiveMatrix(New Matrix4X4)

            Dim pointCollection1 As Collection(Of Position) = New Collection(Of Position)
            pointCollection1.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value / 4) / 2))
            pointCollection1.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value / 4) / 2))
            pointCollection1.Add(New Position(0, (DimMLLA_H.Value / 8) / 2, DimMLLA_H.Value / 4 / 2))
            pointCollection1.Add(New Position(0, (DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value / 4) / 2))
            pointCollection1.Add(New Position(0, -(DimMLLA_H.Value / 8) / 2, -(DimMLLA_H.Value / 4) / 2))
            Dim lineString1 = New LineString3d(pointCollection1)
            ' Same ring as Offset2: the axis distance (H/1.5)/1.5/1.55 must match the negative Y
            ' offset used above, or the ring shifts off its bracket.
            Dim geomout1 As Geometry3d = New Revolution3d(lineString1, New Vector(0, 0, 1), New Position(0, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55, 0), 2 * Math.PI, True)
            geomout1.Transform(transformationMatrix)
            SimplePhysical.Outputs("Offset5") = geomout1

            Dim isDBdata3 As Boolean = True
            TranlationXYZ = New Vector(0, -(DimMLLA_H.Value / 8) / 2 + (DimMLLA_W.Value / 2) + (DimMLLA_H.Value / 8), -DimMLLA_H.Value + DimMLLA_OW_H.Value)
            RotationXYZ = New Vector(0, Math.PI / 2, 0)
            transformationMatrix = GetTransformationMatrix(TranlationXYZ, RotationXYZ)
            transformationMatrix = transformationMatrix4 * transformationMatrix
            transformationMatrix = transformationMatrix1 * transformationMatrix


            geomHelper.SetActiveMatrix(New Matrix4X4)

            Dim geomout2 As Geometry3d
            geomout2 = geomHelper.CreateTrapezoid(Me.OccurrenceConnection, DimMLLA_H.Value / 8, DimMLLA_H.Value / 4 * 2, DimMLLA_H.Value / 8, DimMLLA_H.Value / 4, DimMLLA_H.Value / 4 * 2, isDBdata3)
            ' Same axis-cycling matrix as Offset3, applied before the right bracket placement.
            geomout2.Transform(transformationMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("Offset6") = geomout2

            '---------------------------------------------------------------------------
            'Bolt
            '---------------------------------------------------------------------------

            TranlationXYZ = New Vector(0, -DimMLLA_W.Value / 2 - (DimMLLA_H.Value / 8), ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2 + (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) - DimMLLA_OW_H.Value + (DimMLLA_H.Value / 8 * 1.88))
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix1 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, 0, 0)
            RotationXYZ = New Vector(-DimRotAngle.Value, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(-DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix3 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix4 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, -DimMLLA_W.Value / 2 - (DimMLLA_H.Value / 8), ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2 + (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) - DimMLLA_OW_H.Value + (DimMLLA_H.Value / 8 * 1.88))
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix1 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, 0, 0)
            RotationXYZ = New Vector(-DimRotAngle.Value, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(-DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix3 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix4 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, -DimMLLA_W.Value / 2 - (DimMLLA_H.Value / 8), ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2 + (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) - DimMLLA_OW_H.Value + (DimMLLA_H.Value / 8 * 1.88))
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix1 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, 0, 0)
            RotationXYZ = New Vector(-DimRotAngle.Value, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(-DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix3 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix4 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, -DimMLLA_W.Value / 2 - (DimMLLA_H.Value / 8), ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2 + (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) - DimMLLA_OW_H.Value + (DimMLLA_H.Value / 8 * 1.88))
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix1 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, 0, 0)
            RotationXYZ = New Vector(-DimRotAngle.Value, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(-DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix3 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix4 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, -DimMLLA_W.Value / 2 - (DimMLLA_H.Value / 8), ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2 + (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) - DimMLLA_OW_H.Value + (DimMLLA_H.Value / 8 * 1.88))
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix1 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, 0, 0)
            RotationXYZ = New Vector(-DimRotAngle.Value, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(-DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix3 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix4 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, -DimMLLA_W.Value / 2 - (DimMLLA_H.Value / 8), ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 2 + (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) - DimMLLA_OW_H.Value + (DimMLLA_H.Value / 8 * 1.88))
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix1 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(0, 0, 0)
            RotationXYZ = New Vector(-DimRotAngle.Value, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(-DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix3 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

            TranlationXYZ = New Vector(DimMLLA_OW_B.Value / 2, 0, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.8)) - (DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)))) / 1.5 / 1.55 * 1.162)
            RotationXYZ = New Vector(0, 0, 0)
            transformationMatrix4 = GetTransformationMatrix(TranlationXYZ, RotationXYZ)

        Catch ex As Exception

            ' Throw with no argument rethrows the same exception with its original stack trace, so
            ' the caller sees where geometry creation failed.
            Throw

        End Try


    End Sub

    ''' <summary>
    ''' Keeps the datum point and both cable ports in step with the inputs. Each follows the same
    ''' rule: skip it if the user deleted it, create it if it has no output yet, and re-place it
    ''' only while the user has not taken control of its behaviour.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        Try
            ' Assigned first because CreateCablePort1/2 and EvaluateCablePort1/2 read the part
            ' number and placement matrix through _equipment.
            _equipment = CType(Occurrence, Equipment)

            ' ----------------------------------------------------------------------------------------------
            '   Datum points.
            ' ----------------------------------------------------------------------------------------------
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A newly created output is placed inside its Create method, so the ElseIf
                ' re-evaluation is only needed on later runs.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed only once the user controls the output.
                ' Otherwise it stays tied to the symbol and is re-evaluated on each run.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' ----------------------------------------------------------------------------------------------
            '   Cable Ports.
            ' ----------------------------------------------------------------------------------------------
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    ' CreateCablePort1 also evaluates the new port, so it already has a location
                    ' when stored.
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    ' Same create-or-re-evaluate rule as CablePort1, for the port at the -A/2 end.
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If


            ' Runs after all outputs are handled and passes the occurrence to this class's
            ' ICustomWeightCG implementation.
            EvaluateWeightCG(Occurrence)


        Catch ex As Exception

            Throw

        End Try

    End Sub

#Region "Cable_Port Creation"
    ''' <summary>
    ''' Creates cable port index 1 on the equipment, links its constraint to the CablePort1 output,
    ''' and evaluates it once so the returned port is already positioned.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject

        Dim retObj As BusinessObject
        Dim _Port As CablePort

        ' Instantiate the port.
        _Port = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        ' Set Port Constraint
        _Port.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        ' Return path.
        retObj = _Port
        ' Placing the port before it is returned means EvaluateAssembly gets a fully set port in
        ' the creation branch.
        EvaluateCablePort1(retObj)
        Return retObj

    End Function

    ''' <summary>
    ''' Sets occurrence-centre placement and computes the port's global location and normal from the
    ''' current inputs. EvaluateAssembly calls it again on each run while the user does not control
    ''' the port.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)

        Dim _Port As CablePort

        _Port = CType(businessObject, CablePort)
        ' Set Port Placement.
        _Port.PortConstraint.PortPlacementType = PortPlacementType.ppOccurrenceCenter
        ' Local point: X = A/2 = 0.359791, Y = -W/2 - H/8 = -0.0875665 (the same as
        ' transformationMatrix1's Y), Z = -0.20574 + 0.000857 + 0.02286 + 0.0381 = -0.143923 with
        ' the defaults. DimRotAngle is not applied here.
        Dim _Position = New Vector((DimMLLA_A.Value / 2), (-DimMLLA_W.Value / 2 - (DimMLLA_H.Value / 8)), (-DimMLLA_OW_H.Value + (DimMLLA_H.Value / 8 / 10)) + (((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 1.8))))
        Dim _Rotation = New Vector(0, 0, 0)
        ' The equipment matrix on the left maps the local placement into global coordinates. The
        ' CType turns the Object returned by GetTransformationMatrix back into a Matrix4X4.
        Dim _Matrix = _equipment.Matrix * CType(GetTransformationMatrix(_Position, _Rotation), Matrix4X4)
        ' Instantiate position using output port x, y, z.
        _Port.Location = _Matrix.Origin
        ' Because the local rotation is zero, the normal is the equipment's own X axis.
        _Port.NormalVector = _Matrix.XAxis

    End Sub

    ''' <summary>
    ''' Same as CreateCablePort1 but for port index 2, linked to the CablePort2 output.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject

        Dim retObj As BusinessObject
        Dim _Port As CablePort

        ' Instantiate the port.
        _Port = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        ' Set Port Constraint
        _Port.PortConstraint.ReferenceGeometry = Me.CablePort2.Output
        ' Return path.
        retObj = _Port
        EvaluateCablePort2(retObj)
        Return retObj

    End Function

    ''' <summary>
    ''' Same as EvaluateCablePort1 apart from the X sign of the local point.
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)

        Dim _Port As CablePort

        _Port = CType(businessObject, CablePort)
        ' Set Port Placement.
        _Port.PortConstraint.PortPlacementType = PortPlacementType.ppOccurrenceCenter
        ' Mirrors port 1 at X = -A/2 (-0.359791 by default) with the same Y and Z. The normal
        ' below is still the equipment X axis, the same direction as port 1's.
        Dim _Position = New Vector((-DimMLLA_A.Value / 2), (-DimMLLA_W.Value / 2 - (DimMLLA_H.Value / 8)), (-DimMLLA_OW_H.Value + (DimMLLA_H.Value / 8 / 10)) + (((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 1.8))))
        Dim _Rotation = New Vector(0, 0, 0)
        Dim _Matrix = _equipment.Matrix * CType(GetTransformationMatrix(_Position, _Rotation), Matrix4X4)
        ' Instantiate position using output port x, y, z.
        _Port.Location = _Matrix.Origin
        _Port.NormalVector = _Matrix.XAxis

    End Sub

#End Region

#Region "Datum_Point_Creation"

    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the local origin in the Simple aspect, pointed
    ''' along negative X, and places it relative to its parent before returning it.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject

        Dim _TransformPos = New Position(0, 0, 0)
        Dim _Shape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Simple, AxisDirection.XNegative, _TransformPos, False)
        Dim retObj As BusinessObject = _Shape
        EvaluateDatumPoint1(retObj)
        Return retObj

    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        Dim _Shape As GenericShape = CType(businessObject, GenericShape)
        Dim _Position As Position = New Position(0, 0, 0)
        ' Keeps the datum at the parent's origin (0, 0, 0) on every evaluation, so it does not
        ' move with any input.
        SetChildPositonRelativeToParent(_Shape, _Position)

    End Sub

#End Region

    Private Function ArcTan(ByVal d As Double) As Double

        ArcTan = Math.Atan(d)


    End Function
    ''' <summary>
    ''' Flat copy of a PipePortDef's end, flange, liner, size, rating and schedule values, taken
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

        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' Flange projection and seating depth copy their source values only for termination
            ' class 5. Every other class stores 0.0 in both, while the combined source fields
            ' below are always copied.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0.0
                SeatingDepth = 0.0
            End If

            ' CInt turns the flow direction value into an integer before it is stored in a Long
            ' field.
            FlowDirection = CInt(pipePortDef.FlowDirection)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal size and its unit are kept as separate fields, taken from the NPD
            ' value's Size and Units.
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
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG


    End Sub
End Class
