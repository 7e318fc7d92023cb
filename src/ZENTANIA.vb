' Builds a parametric equipment symbol whose twelve numeric inputs, DimA through DimP, size and
' place its solids and ports. ConstructOutputs turns those inputs into boxes, cylinders and
' trapezoids stored in the SimplePhysical aspect, and skips most solids when a size computed from
' the inputs is zero or less. EvaluateAssembly keeps one datum point and four cable ports in step
' with the inputs: it creates each one, re-places it, or leaves it to the user. Both paths place
' things through GetTransformationMatrix, which turns a translation plus X, Y, Z Euler angles into
' a 4x4 matrix. The port methods depend on EvaluateAssembly setting _equipment before it calls
' them.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Declares caching and variable outputs for the symbol. The set of physical outputs does change
''' with the inputs, because most named outputs in ConstructOutputs are only assigned when a size
''' computed from the inputs is positive.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class ZENTANIA

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "GetTransformationMatrix"

    ''' <summary>
    ''' Calculates the transformation matrix based translation and euler rotation vectors.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Each angle is halved because the rotation is first built as a unit quaternion, whose
        ' components use the sines and cosines of half angles. X, Y and Z are taken as rotations
        ' about those axes.
        Dim sinAngleY As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosAngleY As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinAngleZ As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosAngleZ As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinAngleX As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosAngleX As Double = Math.Cos(eulerAngles.X / 2)
        ' Both qx and qw use these two products, so they are computed once.
        Dim cosYcosZ As Double = cosAngleY * cosAngleZ
        Dim sinYsinZ As Double = sinAngleY * sinAngleZ

        ' This value is the quaternion's x part and the next two are its y and z parts. qw is
        ' the scalar part, and the c-entries below use each one in that role.
        Dim qx As Double = sinAngleX * cosYcosZ - cosAngleX * sinYsinZ

        Dim qy As Double = cosAngleX * sinAngleY * cosAngleZ + sinAngleX * cosAngleY * sinAngleZ

        Dim qz As Double = cosAngleX * cosAngleY * sinAngleZ - sinAngleX * sinAngleY * cosAngleZ

        ' With all three angles zero, every sine is 0 and every cosine is 1. Then qw is 1 and qx,
        ' qy and qz are 0, so the matrix below is the identity plus the translation.
        Dim qw As Double = cosAngleX * cosYcosZ + sinAngleX * sinYsinZ

        ' The sixteen entries are filled by index. Entries 0–2, 4–6 and 8–10 hold where the
        ' rotation sends the local X, Y and Z axes. Entries 3, 7 and 11 stay 0, entries 12–14
        ' carry the translation, and entry 15 is set to 1.
        Dim Transformation As New Matrix4X4

        '   c11
        Transformation.SetIndexValue(0, (((qw * qw) + (qx * qx)) - (qy * qy)) - (qz * qz))
        '   c12
        Transformation.SetIndexValue(1, (2 * qx * qy) + (2 * qw * qz))
        '   c13
        Transformation.SetIndexValue(2, (2 * qx * qz) - (2 * qw * qy))
        '   c14
        Transformation.SetIndexValue(3, 0)

        '   c21
        Transformation.SetIndexValue(4, (2 * qx * qy) - (2 * qw * qz))
        '   c22
        Transformation.SetIndexValue(5, ((qw * qw) - (qx * qx)) + (qy * qy) - (qz * qz))
        '   c23
        Transformation.SetIndexValue(6, (2 * qy * qz) + (2 * qw * qx))
        '   c24
        Transformation.SetIndexValue(7, 0)

        '   c31
        Transformation.SetIndexValue(8, (2 * qx * qz) + (2 * qw * qy))
        '   c32
        Transformation.SetIndexValue(9, (2 * qy * qz) - (2 * qw * qx))
        '   c33
        Transformation.SetIndexValue(10, ((qw * qw) - (qx * qx)) - (qy * qy) + (qz * qz))
        '   c34
        Transformation.SetIndexValue(11, 0)

        '   c41
        Transformation.SetIndexValue(12, translation.X)
        '   c42
        Transformation.SetIndexValue(13, translation.Y)
        '   c43
        Transformation.SetIndexValue(14, translation.Z)
        '   c44
        Transformation.SetIndexValue(15, 1)

        ' Worked example for eulerAngles (0, π, 0): half of Y is π/2, so qy is 1 and qx, qz and qw
        ' are 0, up to rounding. Entries 0, 5 and 10 become -1, 1 and -1 and every other rotation
        ' term is 0: a half turn about Y that reverses X and Z and keeps Y. For (0, π/2, 0), qy
        ' and qw are both about 0.7071. Entry 0 becomes 0 and entry 2 becomes -1, so the local X
        ' axis is sent to -Z, and entry 8 becomes 1, so Z is sent to +X.
        Return Transformation

    End Function

#End Region

#Region "Construct Outputs"


    ''' <summary>
    ''' Every solid follows the same steps. Choose a translation and Euler angles, turn them into a
    ''' matrix, and compose it with a parent frame. Then create a primitive in local coordinates,
    ''' transform it, and store it under a fixed name in SimplePhysical.Outputs. Most blocks are
    ''' guarded by a size test, so a zero or negative dimension leaves that name unassigned and
    ''' keeps the value away from the geometry constructors. FrontPrism1 and FrontPrism2 have no
    ''' guard. The local variables are reused from block to block, so each block must set
    ''' translation, eulerAngles and the geometry matrix before it uses them.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        ' The handler only rethrows, so a failure in any block stops the blocks after it and
        ' reaches the caller with its original stack.
        Try
            ' One helper serves every cylinder and trapezoid below. Its active matrix is set to a
            ' fresh matrix before each primitive, so no placement carries over from the previous
            ' one.
            Dim ZENTANIA_Helper As New SymbolGeometryHelper
            ' This is a scratch matrix. It is overwritten for each primitive and then composed
            ' with a parent frame before that primitive is transformed.
            Dim transformationMatrixGeometry As Matrix4X4 = New Matrix4X4
            Dim transformationMatrixEquipment As Matrix4X4 = New Matrix4X4
            ' There are four mount frames. Each is computed once and shared by the three boxes of
            ' that mount.
            Dim transformationMatrixMount1 As Matrix4X4 = New Matrix4X4
            Dim transformationMatrixMount2 As Matrix4X4 = New Matrix4X4
            Dim transformationMatrixMount3 As Matrix4X4 = New Matrix4X4
            Dim transformationMatrixMount4 As Matrix4X4 = New Matrix4X4
            ' This frame is shared by both side-mount boxes.
            Dim transformationMatrixSideMount1 As Matrix4X4 = New Matrix4X4
            ' Reused for every rectangular profile; each block assigns a new collection before
            ' adding points.
            Dim points As Collection(Of Position)
            Dim translation As Vector
            Dim eulerAngles As Vector
            Dim output As Geometry3d

            ' Zero translation and zero angles make this matrix the identity, so later products
            ' with it leave each geometry matrix's values unchanged. Changing these two vectors
            ' would move or turn every solid composed with it. That excludes the mount and
            ' side-mount boxes, which compose with their own frames.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            transformationMatrixEquipment = GetTransformationMatrix(translation, eulerAngles)

            '   Back box

            If CBool((CDbl(DimM.Value * 0.45) > 0)) Then
                ' Back box placement: a half turn about Y at X = -M*0.05. If the profile in the
                ' local X = 0 plane is swept along +X by M*0.45, the box ends up spanning X from
                ' -M*0.05 to -M*0.5. With the default M of 0.26035, that is -0.0130175 to
                ' -0.130175.
                translation = New Vector(CDbl((-DimM.Value * 0.05)), 0, 0)
                eulerAngles = New Vector(0, System.Math.PI, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ' The primitive is created under a freshly constructed active matrix. Its
                ' placement comes from the Transform call that follows, not from the helper.
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                ' The rectangle lies in the local X = 0 plane. Y spans ±E*0.4, and Z spans
                ' ±(2B-A)/2 because B-(A-B) equals 2B-A. The defaults give Y ±0.1323848 and Z
                ' ±0.301625.
                points = New Collection(Of Position)

                points.Add(New Position(0,
                                -(CDbl(CDbl(DimE.Value * 0.8)) / 2),
                                -0.5 * (DimB.Value - (DimA.Value - DimB.Value)),
                                False))
                points.Add(New Position(0,
                               (CDbl(CDbl(DimE.Value * 0.8)) / 2),
                               -0.5 * (DimB.Value - (DimA.Value - DimB.Value)),
                               False))
                points.Add(New Position(0,
                               (CDbl(CDbl(DimE.Value * 0.8)) / 2),
                               0.5 * (DimB.Value - (DimA.Value - DimB.Value)),
                               False))
                points.Add(New Position(0,
                               -(CDbl(CDbl(DimE.Value * 0.8)) / 2),
                               0.5 * (DimB.Value - (DimA.Value - DimB.Value)),
                               False))
                ' The fifth point repeats the first so that the line string closes the rectangle;
                ' four points alone would leave one side open.
                points.Add(New Position(0,
                               -(CDbl(CDbl(DimE.Value * 0.8)) / 2),
                               -0.5 * (DimB.Value - (DimA.Value - DimB.Value)),
                               False))

                ' The closed polyline is the profile that Projection3d sweeps.
                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)

                ' The sweep runs along local +X and the profile lies in the X = 0 plane, so all of
                ' the solid's depth is along X before the transform.
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                ' The depth is M*0.45, the same value the guard tests, so a zero or negative
                ' length never reaches Projection3d.
                output = New Projection3d(baseCurve, projectionVector, CDbl(DimM.Value * 0.45), True)
                ' Transform moves the solid from local coordinates into the symbol frame using the
                ' composed matrix.
                output.Transform(transformationMatrixGeometry)

                ' The name is set only when the guard passes; otherwise this output is absent for
                ' this evaluation.
                SimplePhysical.Outputs("BackBox1") = output

            End If

            '   Conduit cylinders

            If CBool((CDbl(DimB.Value) > 0)) Then
                ' ConduitCylinder1 sits at X = -K, Y = 0, Z = B/2 with a quarter turn about Y.
                ' EvaluateCablePort3 uses the same translation and angles, so that port lands at
                ' this cylinder's placement origin. The quarter turn sends the local X axis to -Z.
                translation = New Vector(CDbl((-DimK.Value)), 0, CDbl(DimB.Value) * 0.5)
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)


                ' Radius J/2 and length B, which are 0.0254 and 0.62865 with the defaults. The
                ' guard tests B because B is the length passed here.
                output = ZENTANIA_Helper.CreateCylinder(OccurrenceConnection, CDbl(DimJ.Value / 2), DimB.Value)
                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("ConduitCylinder1") = output

            End If

            If CBool((CDbl(DimB.Value) > 0)) Then
                ' This is ConduitCylinder1 shifted to Y = -L, the same placement
                ' EvaluateCablePort1 uses for port 1.
                translation = New Vector(CDbl((-DimK.Value)), CDbl((-DimL.Value)), CDbl(DimB.Value) * 0.5)
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)


                ' The radius is J/4, half that of ConduitCylinder1, with the same length B; the
                ' defaults give 0.0127.
                output = ZENTANIA_Helper.CreateCylinder(OccurrenceConnection, CDbl(DimJ.Value / 2 / 2), DimB.Value)
                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("ConduitCylinder2") = output

            End If

            '   Front cylinders

            If CBool((CDbl(DimG.Value - DimM.Value) > 0)) Then
                ' FrontCylinder1 to FrontCylinder4 share X = -M and Y = L/2, and each gets a half
                ' turn about Y. They step along Z in increments of C*0.075: C*0.125, 0.2, 0.275
                ' and 0.35. With the default C of 0.68326 that is about 0.0854, 0.1367, 0.1879 and
                ' 0.2391.
                translation = New Vector(CDbl((-DimM.Value)), CDbl((DimL.Value / 2)), CDbl(DimC.Value * 0.125))
                eulerAngles = New Vector(0, System.Math.PI, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)


                ' The length is G-M, so all four front cylinders are skipped when G is not larger
                ' than M. The defaults give a length of 0.047752 and a radius of J/4 = 0.0127.
                output = ZENTANIA_Helper.CreateCylinder(OccurrenceConnection, CDbl(DimJ.Value / 2 / 2), DimG.Value - DimM.Value)
                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("FrontCylinder1") = output

            End If

            If CBool((CDbl(DimG.Value - DimM.Value) > 0)) Then
                ' This is the second front cylinder, placed C*0.075 further along Z than the
                ' first. Its guard, radius and length are the same as the first one's.
                translation = New Vector(CDbl((-DimM.Value)), CDbl((DimL.Value / 2)), CDbl(DimC.Value * 0.2))
                eulerAngles = New Vector(0, System.Math.PI, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)


                output = ZENTANIA_Helper.CreateCylinder(OccurrenceConnection, CDbl(DimJ.Value / 2 / 2), DimG.Value - DimM.Value)
                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("FrontCylinder2") = output


            End If

            If CBool((CDbl(DimG.Value - DimM.Value) > 0)) Then
                translation = New Vector(CDbl((-DimM.Value)), CDbl((DimL.Value / 2)), CDbl(DimC.Value * 0.275))
                eulerAngles = New Vector(0, System.Math.PI, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)


                output = ZENTANIA_Helper.CreateCylinder(OccurrenceConnection, CDbl(DimJ.Value / 2 / 2), DimG.Value - DimM.Value)
                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("FrontCylinder3") = output


            End If

            If CBool((CDbl(DimG.Value - DimM.Value) > 0)) Then
                translation = New Vector(CDbl((-DimM.Value)), CDbl((DimL.Value / 2)), CDbl(DimC.Value * 0.35))
                eulerAngles = New Vector(0, System.Math.PI, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)


                output = ZENTANIA_Helper.CreateCylinder(OccurrenceConnection, CDbl(DimJ.Value / 2 / 2), DimG.Value - DimM.Value)
                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("FrontCylinder4") = output


            End If

            '   Front prisms

            translation = New Vector(CDbl((-DimM.Value * 0.7)), 0, 0)
            ' FrontPrism1 gets a half turn about Y at X = -M*0.7, where the middle box's swept far
            ' face ends. No size guard applies, so it is assigned on every pass that reaches it.
            eulerAngles = New Vector(0, System.Math.PI, 0)
            transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

            '   Account for any translation and rotation at the equipment level
            transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

            ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)


            ' The trapezoid sizes come from E and the height 2B-A: E*0.7 and 2B-A, then E*0.6 and
            ' 0.9*(2B-A), with M*0.3 as the last length. The defaults give 0.2316734, 0.60325,
            ' 0.1985772, 0.542925 and 0.078105.
            output = ZENTANIA_Helper.CreateTrapezoid(OccurrenceConnection, DimE.Value * 0.7, (DimB.Value - (DimA.Value - DimB.Value)), DimE.Value * 0.6, (DimB.Value - (DimA.Value - DimB.Value)) * 0.9, DimM.Value * 0.3, True)
            ' Read with the index layout GetTransformationMatrix uses, the extra matrix sends X to
            ' Y, Y to Z and Z to X with no translation. It is a cyclic swap of the trapezoid's
            ' axes, combined with the placement matrix.
            output.Transform(transformationMatrixGeometry * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))


            SimplePhysical.Outputs("FrontPrism1") = output

            ' FrontPrism2 translation: X is -M*0.5 + C*0.025, Y simplifies to -(E+F)/4, and Z is P
            ' - B/2. The defaults give about -0.1130935, -0.1765935 and 0.244475. The switch
            ' cylinder below uses the same X and Z.
            translation = New Vector(CDbl(-DimM.Value * 0.5 + DimC.Value * 0.05 / 2), DimF.Value / 4 - DimE.Value / 4 - DimF.Value * 0.5, -DimB.Value * 0.5 + DimP.Value)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

            '   Account for any translation and rotation at the equipment level
            transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

            ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)


            ' The sizes use half the F-E difference, (F-E)/2 = 0.02225 by default, together with
            ' C*0.025 and C*0.05. The last length is M*0.5 + C*0.025, which is 0.1472565 by
            ' default.
            output = ZENTANIA_Helper.CreateTrapezoid(OccurrenceConnection, DimF.Value / 2 - DimE.Value / 2, DimC.Value * 0.05 / 2, DimF.Value / 2 - DimE.Value / 2, DimC.Value * 0.05, DimM.Value * 0.5 + DimC.Value * 0.025, True)
            ' Uses the same axis swap as FrontPrism1.
            output.Transform(transformationMatrixGeometry * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            SimplePhysical.Outputs("FrontPrism2") = output


            '   Hinge boxes

            If CBool((CDbl(DimM.Value * 0.2) > 0)) Then

                ' HingeBox1 sits at X = -M*0.125 - M*0.5 = -M*0.625, Y = F/2, Z = C*0.375. The
                ' defaults give -0.16271875, 0.187706 and 0.2562225.
                translation = New Vector(CDbl(-(DimM.Value * 0.25) / 2 - DimM.Value * 0.5), CDbl(DimF.Value * 0.5), CDbl(DimC.Value * 0.375))
                ' A quarter turn about -Z sends local X to -Y and local Y to +X. The box is
                ' therefore swept from Y = F/2 toward smaller Y by M*0.2. Its M*0.25 profile width
                ' runs along X, from -M*0.75 to -M*0.5.
                eulerAngles = New Vector(0, 0, -1.5707963267948966)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                ' The profile is M*0.25 along local Y by C*0.15 along local Z, centred on the
                ' origin and closed by repeating the first point.
                points.Add(New Position(0,
                                -CDbl(CDbl(DimM.Value * 0.25) / 2),
                                -CDbl(CDbl(DimC.Value * 0.15) / 2),
                                False))
                points.Add(New Position(0,
                               (CDbl(CDbl(DimM.Value * 0.25)) / 2),
                               -CDbl(CDbl(DimC.Value * 0.15) / 2),
                               False))
                points.Add(New Position(0,
                               (CDbl(CDbl(DimM.Value * 0.25)) / 2),
                               (CDbl(CDbl(DimC.Value * 0.15)) / 2),
                               False))
                points.Add(New Position(0,
                               -CDbl(CDbl(DimM.Value * 0.25) / 2),
                               (CDbl(CDbl(DimC.Value * 0.15)) / 2),
                               False))
                points.Add(New Position(0,
                               -CDbl(CDbl(DimM.Value * 0.25) / 2),
                               -CDbl(CDbl(DimC.Value * 0.15) / 2),
                               False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)
                ' The depth is M*0.2, the value in the guard. The M*0.25 profile width is not
                ' tested separately, but it is positive whenever M*0.2 is.
                output = New Projection3d(baseCurve, projectionVector, CDbl(DimM.Value * 0.2), True)
                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("HingeBox1") = output
            End If

            If CBool((CDbl(DimM.Value * 0.2) > 0)) Then

                ' HingeBox2 repeats HingeBox1 with Z negated, at -C*0.375, with the same rotation,
                ' profile and depth.
                translation = New Vector(CDbl(-(DimM.Value * 0.25) / 2 - DimM.Value * 0.5), CDbl(DimF.Value * 0.5), CDbl(-DimC.Value * 0.375))
                eulerAngles = New Vector(0, 0, -1.5707963267948966)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)
                points.Add(New Position(0,
                                -CDbl(CDbl(DimM.Value * 0.25) / 2),
                                -CDbl(CDbl(DimC.Value * 0.15) / 2),
                                False))
                points.Add(New Position(0,
                               (CDbl(CDbl(DimM.Value * 0.25)) / 2),
                               -CDbl(CDbl(DimC.Value * 0.15) / 2),
                               False))
                points.Add(New Position(0,
                               (CDbl(CDbl(DimM.Value * 0.25)) / 2),
                               (CDbl(CDbl(DimC.Value * 0.15)) / 2),
                               False))
                points.Add(New Position(0,
                               -CDbl(CDbl(DimM.Value * 0.25) / 2),
                               (CDbl(CDbl(DimC.Value * 0.15)) / 2),
                               False))
                points.Add(New Position(0,
                               -CDbl(CDbl(DimM.Value * 0.25) / 2),
                               -CDbl(CDbl(DimC.Value * 0.15) / 2),
                               False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)
                output = New Projection3d(baseCurve, projectionVector, CDbl(DimM.Value * 0.2), True)
                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("HingeBox2") = output
            End If

            '   Middle box

            If CDbl(DimM.Value * 0.2) > 0 Then

                ' The middle box gets a half turn about Y at X = -M*0.5. Sweeping M*0.2 along
                ' local +X makes it span X from -M*0.5 to -M*0.7. It therefore meets the back box
                ' at -M*0.5 and reaches FrontPrism1's position at -M*0.7.
                translation = New Vector(CDbl(-DimM.Value * 0.5), 0, 0)
                eulerAngles = New Vector(0, System.Math.PI, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                ' The profile is the full E by C rectangle: ±0.165481 in Y and ±0.34163 in Z with
                ' the defaults. With the default C it is taller in Z than the back box's 2B-A.
                points.Add(New Position(0, -CDbl(CDbl(DimE.Value) / 2),
                                                -CDbl(CDbl(DimC.Value) / 2), False))
                points.Add(New Position(0, CDbl(CDbl(DimE.Value) / 2),
                                               -CDbl(CDbl(DimC.Value) / 2), False))
                points.Add(New Position(0, CDbl(CDbl(DimE.Value) / 2),
                                               CDbl(CDbl(DimC.Value) / 2), False))
                points.Add(New Position(0, -CDbl(CDbl(DimE.Value) / 2),
                                               CDbl(CDbl(DimC.Value) / 2), False))
                points.Add(New Position(0, -CDbl(CDbl(DimE.Value) / 2),
                                               -CDbl(CDbl(DimC.Value) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                ' The depth is M*0.2, 0.05207 by default, the same value the guard tests.
                output = New Projection3d(baseCurve, projectionVector, CDbl(DimM.Value * 0.2), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("MidBox1") = output

            End If

            '   Switch cylinder

            If CBool(CDbl((((DimF.Value - DimE.Value) / 2) + DimE.Value * 0.1)) > 0) Then
                ' SwitchCylinder1 shares X and Z with FrontPrism2 but sits at Y = -F/2 instead of
                ' -(E+F)/4. The quarter turn about +Z sends local X to +Y.
                translation = New Vector(CDbl((-DimM.Value * 0.5 + DimC.Value * 0.05 / 2)), CDbl(-(DimF.Value * 0.5)), CDbl(-DimB.Value * 0.5 + DimP.Value))
                eulerAngles = New Vector(0, 0, 1.5707963267948966)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixEquipment * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                ' Radius C*0.025 and length (F-E)/2 + E*0.1, which is the guarded value. The
                ' defaults give 0.0170815 and 0.0553462. The cylinder is still built when F equals
                ' E, as long as E is positive.
                output = ZENTANIA_Helper.CreateCylinder(OccurrenceConnection, CDbl(DimC.Value * 0.05 / 2), ((DimF.Value - DimE.Value) / 2) + DimE.Value * 0.1)
                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("SwitchCylinder1") = output


            End If

            '   Mount 1

            translation = New Vector(CDbl((-DimM.Value * 0.05 / 2)), 0, 0)
            ' Mount1 frame: an X offset of -M*0.025, half of the M*0.05 profile size used by every
            ' mount box, and no rotation. Its three boxes compose with this frame instead of
            ' transformationMatrixEquipment.
            eulerAngles = New Vector(0, 0, 0)
            transformationMatrixMount1 = GetTransformationMatrix(translation, eulerAngles)

            ' Mount1Box1 exists only while A*0.15 exceeds A-B, which is the same as B > 0.85*A.
            ' The defaults give 0.0981075 - 0.0254 = 0.0726075, so it is built.
            If CBool((CDbl(DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0)) Then
                ' The box sits at Y = D/2 and Z = B/2 - (A-B)/2. That Z equals (2B-A)/2, the top
                ' of the back box's Z range. The defaults give 0.0762 and 0.301625. The quarter
                ' turn about Y sends local X to -Z.
                translation = New Vector(0, CDbl((DimD.Value * 0.5)), CDbl(DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount1 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                ' The profile is 3(A-B) along local Y by M*0.05 along local Z; the defaults give
                ' ±0.0381 and ±0.00650875.
                points.Add(New Position(0, -CDbl(CDbl(DimA.Value - DimB.Value) * 3 / 2),
                                              -CDbl(CDbl(DimM.Value * 0.05) / 2), False))
                points.Add(New Position(0, CDbl(CDbl(DimA.Value - DimB.Value) * 3 / 2),
                                              -CDbl(CDbl(DimM.Value * 0.05) / 2), False))
                points.Add(New Position(0, CDbl(CDbl(DimA.Value - DimB.Value) * 3 / 2),
                                              CDbl(CDbl(DimM.Value * 0.05) / 2), False))
                points.Add(New Position(0, -CDbl(CDbl(DimA.Value - DimB.Value) * 3 / 2),
                                                CDbl(CDbl(DimM.Value * 0.05) / 2), False))
                points.Add(New Position(0, -CDbl(CDbl(DimA.Value - DimB.Value) * 3 / 2),
                                               -CDbl(CDbl(DimM.Value * 0.05) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                ' The depth is the guarded A*0.15 - (A-B), 0.0726075 by default.
                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15 - (DimA.Value - DimB.Value)))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount1Box1") = output

            End If

            ' Mount1Box2 and Mount1Box3 only need A*0.15 > 0, so they can exist when Mount1Box1 is
            ' skipped.
            If CBool((CDbl(DimA.Value * 0.15)) > 0) Then
                ' Y = D/2 - (A-B)/2 + 1.5(A-B) simplifies to D/2 + (A-B), and Mount1Box3's Y
                ' simplifies to D/2 - (A-B). The two boxes therefore sit on either side of
                ' Mount1Box1's Y, at Z = A/2. The defaults give Y 0.1016 and 0.0508, and Z
                ' 0.327025.
                translation = New Vector(0, CDbl((DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5)), CDbl(DimA.Value * 0.5))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount1 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                ' The profile is (A-B) by M*0.05, one third of Mount1Box1's width; the defaults
                ' give ±0.0127 and ±0.00650875.
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                ' The depth is A*0.15, 0.0981075 by default, and the guard tests this same value.
                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount1Box2") = output

            End If

            If CBool((CDbl(DimA.Value * 0.15)) > 0) Then
                ' Mirrors Mount1Box2 about Y = D/2, giving D/2 - (A-B), which is 0.0508 by
                ' default.
                translation = New Vector(0, CDbl((DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5)), CDbl(DimA.Value * 0.5))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount1 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                               -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                                CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                               -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount1Box3") = output

            End If

            '   Mount 2

            translation = New Vector(CDbl((-DimM.Value * 0.05 / 2)), CDbl(-DimD.Value), 0)
            ' Mount2 frame: Mount1's frame shifted by -D along Y. Its boxes repeat Mount1's one D
            ' lower in Y, which is 0.1524 by default.
            eulerAngles = New Vector(0, 0, 0)
            transformationMatrixMount2 = GetTransformationMatrix(translation, eulerAngles)

            ' Mount2's three boxes use the same guards, sizes and local translations as Mount1's;
            ' only the frame differs.
            If CBool((CDbl(DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0)) Then
                translation = New Vector(0, CDbl((DimD.Value * 0.5)), CDbl(DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount2 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)


                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value) * 3) / 2),
                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value) * 3) / 2,
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value) * 3) / 2,
                                               (CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value) * 3) / 2),
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value) * 3) / 2),
                                               -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15 - (DimA.Value - DimB.Value)))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount2Box1") = output

            End If

            If CBool((CDbl(DimA.Value * 0.15)) > 0) Then
                translation = New Vector(0, CDbl((DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5)), CDbl(DimA.Value * 0.5))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount2 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                             -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                              CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount2Box2") = output

            End If

            If CBool((CDbl(DimA.Value * 0.15)) > 0) Then
                translation = New Vector(0, CDbl((DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5)), CDbl(DimA.Value * 0.5))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount2 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                             -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                              CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                             -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount2Box3") = output

            End If

            '   Mount 3

            translation = New Vector(CDbl((-DimM.Value * 0.05 / 2)), 0, 0)
            ' Mount3 frame: Mount1's offset plus a half turn about Y. Its three boxes are Mount1's
            ' boxes turned halfway round Y.
            eulerAngles = New Vector(0, System.Math.PI, 0)

            transformationMatrixMount3 = GetTransformationMatrix(translation, eulerAngles)

            If CBool((CDbl(DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0)) Then
                translation = New Vector(0, CDbl((DimD.Value * 0.5)), CDbl(DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount3 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)


                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value) * 3) / 2),
                          -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value) * 3) / 2,
                                          -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value) * 3) / 2,
                                           (CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value) * 3) / 2),
                                           CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value) * 3) / 2),
                                           -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)


                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15 - (DimA.Value - DimB.Value)))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount3Box1") = output

            End If

            If CBool((CDbl(DimA.Value * 0.15)) > 0) Then
                translation = New Vector(0, CDbl((DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5)), CDbl(DimA.Value * 0.5))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount3 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                                CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                               -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount3Box2") = output

            End If

            If CBool((CDbl(DimA.Value * 0.15)) > 0) Then
                translation = New Vector(0, CDbl((DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5)), CDbl(DimA.Value * 0.5))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount3 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                                CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                               -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount3Box3") = output

            End If

            '   Mount 4

            translation = New Vector(CDbl((-DimM.Value * 0.05 / 2)), CDbl(-DimD.Value), 0)
            ' Mount4 frame: Mount2's offset plus the same half turn about Y that Mount3 adds to
            ' Mount1.
            eulerAngles = New Vector(0, System.Math.PI, 0)

            transformationMatrixMount4 = GetTransformationMatrix(translation, eulerAngles)

            If CBool((CDbl(DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0)) Then
                translation = New Vector(0, CDbl((DimD.Value * 0.5)), CDbl(DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount4 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)


                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value) * 3) / 2),
                          -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value) * 3) / 2,
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value) * 3) / 2,
                                               (CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value) * 3) / 2),
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value) * 3) / 2),
                                               -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)


                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15 - (DimA.Value - DimB.Value)))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount4Box1") = output

            End If

            If CBool((CDbl(DimA.Value * 0.15)) > 0) Then
                translation = New Vector(0, CDbl((DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5)), CDbl(DimA.Value * 0.5))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount4 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                                CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                               -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount4Box2") = output

            End If

            If CBool((CDbl(DimA.Value * 0.15)) > 0) Then
                translation = New Vector(0, CDbl((DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5)), CDbl(DimA.Value * 0.5))
                eulerAngles = New Vector(0, 1.5707963267948966, 0)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixMount4 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)

                points = New Collection(Of Position)

                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                              -(CDbl((DimM.Value * 0.05)) / 2), False))
                points.Add(New Position(0, CDbl((DimA.Value - DimB.Value)) / 2,
                                               CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                                CDbl((DimM.Value * 0.05)) / 2, False))
                points.Add(New Position(0, -(CDbl((DimA.Value - DimB.Value)) / 2),
                                               -(CDbl((DimM.Value * 0.05)) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimA.Value * 0.15))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("Mount4Box3") = output

            End If

            '   Side mounts

            translation = New Vector(CDbl(-DimM.Value * 0.05 / 2), 0, 0)
            ' Side-mount frame: an X offset of -M*0.025 and no rotation, shared by both side-mount
            ' boxes.
            eulerAngles = New Vector(0, 0, 0)

            transformationMatrixSideMount1 = GetTransformationMatrix(translation, eulerAngles)

            ' Both side-mount boxes only need E*0.2 > 0, which is their sweep length.
            If CBool((CDbl(DimE.Value * 0.2)) > 0) Then
                ' SideMountBox1 sits at Y = -F/2 and Z = C*0.15, which is 0.102489 by default. The
                ' quarter turn about +Z sends local X to +Y, so the box is swept inward from the
                ' -Y side.
                translation = New Vector(0, CDbl((-DimF.Value * 0.5)), CDbl(DimC.Value * 0.15))
                eulerAngles = New Vector(0, 0, 1.5707963267948966)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixSideMount1 * transformationMatrixGeometry

                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)
                points = New Collection(Of Position)


                ' The profile is M*0.05 along local Y by C*0.1 along local Z; the defaults give
                ' ±0.00650875 and ±0.034163.
                points.Add(New Position(0, -CDbl((CDbl(DimM.Value) * 0.05) / 2),
                               -CDbl((CDbl(DimC.Value) * 0.1) / 2), False))
                points.Add(New Position(0, CDbl((CDbl(DimM.Value) * 0.05) / 2),
                                              -CDbl((CDbl(DimC.Value) * 0.1) / 2), False))
                points.Add(New Position(0, CDbl((CDbl(DimM.Value) * 0.05) / 2),
                                               CDbl((CDbl(DimC.Value) * 0.1) / 2), False))
                points.Add(New Position(0, -CDbl((CDbl(DimM.Value) * 0.05) / 2),
                                               CDbl((CDbl(DimC.Value) * 0.1) / 2), False))
                points.Add(New Position(0, -CDbl((CDbl(DimM.Value) * 0.05) / 2),
                                               -CDbl((CDbl(DimC.Value) * 0.1) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                ' The depth is E*0.2, 0.0661924 by default.
                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimE.Value * 0.2))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("SideMountBox1") = output

            End If

            If CBool((CDbl(DimE.Value * 0.2)) > 0) Then
                ' SideMountBox2 mirrors SideMountBox1 to Y = F/2. The opposite quarter turn about
                ' Z sends its local X to -Y, so it is also swept toward the centre.
                translation = New Vector(0, CDbl((DimF.Value * 0.5)), CDbl(DimC.Value * 0.15))
                eulerAngles = New Vector(0, 0, -1.5707963267948966)
                transformationMatrixGeometry = GetTransformationMatrix(translation, eulerAngles)

                '   Account for any translation and rotation at the equipment level
                transformationMatrixGeometry = transformationMatrixSideMount1 * transformationMatrixGeometry
                ZENTANIA_Helper.SetActiveMatrix(New Matrix4X4)
                points = New Collection(Of Position)


                points.Add(New Position(0, -CDbl((CDbl(DimM.Value) * 0.05) / 2),
                             -CDbl((CDbl(DimC.Value) * 0.1) / 2), False))
                points.Add(New Position(0, CDbl((CDbl(DimM.Value) * 0.05) / 2),
                                              -CDbl((CDbl(DimC.Value) * 0.1) / 2), False))
                points.Add(New Position(0, CDbl((CDbl(DimM.Value) * 0.05) / 2),
                                               CDbl((CDbl(DimC.Value) * 0.1) / 2), False))
                points.Add(New Position(0, -CDbl((CDbl(DimM.Value) * 0.05) / 2),
                                               CDbl((CDbl(DimC.Value) * 0.1) / 2), False))
                points.Add(New Position(0, -CDbl((CDbl(DimM.Value) * 0.05) / 2),
                                               -CDbl((CDbl(DimC.Value) * 0.1) / 2), False))

                Dim baseCurve As Ingr.SP3D.Common.Middle.ICurve = New LineString3d(points)
                Dim projectionVector As Vector = New Vector(1, 0, 0)

                output = New Projection3d(baseCurve, projectionVector, (CDbl((DimE.Value * 0.2))), True)

                output.Transform(transformationMatrixGeometry)

                SimplePhysical.Outputs("SideMountBox2") = output

            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region
#Region "EvaluateAssembly"
    'The EvaluateAssembly method is used to manipulate symbol inputs before output construction.
    Public Overrides Sub EvaluateAssembly()
        ' Runs the same keep-or-rebuild steps for the datum point first and then for the four
        ' ports in order, then calls EvaluateWeightCG. Any exception is rethrown unchanged.
        Try
            ' This must be set before any port method runs, because CreateCablePortN and
            ' EvaluateCablePortN read _equipment.Part.PartNumber and _equipment.Matrix. DirectCast
            ' throws if the occurrence is not an Equipment.
            _equipment = DirectCast(Occurrence, Equipment)
            ' If the user has deleted this output, it is left alone entirely: it is not recreated,
            ' re-placed or flagged.
            If Not DatumPoint1.HasBeenDeletedByUser Then

                ' A missing output is created, and creating it also places it. An existing one is
                ' re-placed from the current inputs only while the user has not taken control of
                ' its behaviour.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If

                ' This flag is refreshed on every pass, after any creation. It allows the output
                ' to be deleted on its own only while the user controls its behaviour.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ' The four ports follow the datum's steps exactly; only the create and evaluate
            ' methods differ.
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

            '   Update the WeightCG of this Part
            EvaluateWeightCG(Occurrence)


        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region

#Region "CablePort"

    ''' <summary>
    ''' Creates cable port 1 on the equipment, tagged with the part number and index 1. It places
    ''' the port at once through EvaluateCablePort1, so a new port gets the same placement as a
    ''' re-evaluated one.
    ''' </summary>
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        DirectCast(port, GenericPort).PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim ret As Ingr.SP3D.Common.Middle.BusinessObject = port
        EvaluateCablePort1(ret)

        Return ret
    End Function

    ''' <summary>
    ''' Re-places cable port 1 from the current inputs. It runs on creation and on each
    ''' EvaluateAssembly pass while the user does not control the port.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)
        ' The placement type is set to Rotational on every evaluation, not only at creation.
        DirectCast(port, GenericPort).PortConstraint.PortPlacementType = PortPlacementType.Rotational

        ' Uses the same translation and angles as ConduitCylinder2 in ConstructOutputs: X = -K, Y
        ' = -L, Z = B/2, with a quarter turn about Y.
        Dim translation As Vector = New Vector(CDbl((-DimK.Value)), CDbl((-DimL.Value)), CDbl(DimB.Value) * 0.5)
        Dim eulerAngles As Vector = New Vector(0, 1.5707963267948966, 0)
        ' The local matrix is composed with _equipment.Matrix, whereas ConstructOutputs uses an
        ' identity frame, so Location and NormalVector include whatever placement that matrix
        ' holds. CType is needed because GetTransformationMatrix declares no return type.
        Dim transformationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        ' The port sits at the composed matrix's origin. For an identity equipment matrix that is
        ' (-K, -L, B/2), which is (-0.08255, -0.079502, 0.314325) with the defaults.
        DirectCast(port, DistributionPort).Location = transformationMatrix.Origin
        ' The normal is the composed X axis. The local quarter turn about Y alone sends X to -Z.
        DirectCast(port, DistributionPort).NormalVector = transformationMatrix.XAxis
    End Sub

    Private Function CreateCablePort2() As Ingr.SP3D.Common.Middle.BusinessObject
        ' Port index 2; otherwise this matches CreateCablePort1.
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        DirectCast(port, GenericPort).PortConstraint.ReferenceGeometry = CablePort2.Output

        Dim ret As Ingr.SP3D.Common.Middle.BusinessObject = port
        EvaluateCablePort2(ret)

        Return ret
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)
        DirectCast(port, GenericPort).PortConstraint.PortPlacementType = PortPlacementType.Rotational

        ' Port 2 mirrors port 1 to Z = -B/2. It keeps the same X, Y and quarter turn about Y, so
        ' its normal is built the same way.
        Dim translation As Vector = New Vector(CDbl((-DimK.Value)), CDbl((-DimL.Value)), CDbl(-DimB.Value) * 0.5)
        Dim eulerAngles As Vector = New Vector(0, 1.5707963267948966, 0)
        Dim transformationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        DirectCast(port, DistributionPort).Location = transformationMatrix.Origin
        DirectCast(port, DistributionPort).NormalVector = transformationMatrix.XAxis
    End Sub

    Private Function CreateCablePort3() As Ingr.SP3D.Common.Middle.BusinessObject
        ' Port index 3; otherwise this matches CreateCablePort1.
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        DirectCast(port, GenericPort).PortConstraint.ReferenceGeometry = CablePort3.Output

        Dim ret As Ingr.SP3D.Common.Middle.BusinessObject = port
        EvaluateCablePort3(ret)

        Return ret
    End Function

    Private Sub EvaluateCablePort3(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)
        DirectCast(port, GenericPort).PortConstraint.PortPlacementType = PortPlacementType.Rotational

        ' Port 3 uses ConduitCylinder1's translation: X = -K, Y = 0, Z = B/2.
        Dim translation As Vector = New Vector(CDbl((-DimK.Value)), 0, CDbl(DimB.Value) * 0.5)
        Dim eulerAngles As Vector = New Vector(0, 1.5707963267948966, 0)
        Dim transformationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        DirectCast(port, DistributionPort).Location = transformationMatrix.Origin
        DirectCast(port, DistributionPort).NormalVector = transformationMatrix.XAxis
    End Sub

    Private Function CreateCablePort4() As Ingr.SP3D.Common.Middle.BusinessObject
        ' Port index 4; otherwise this matches CreateCablePort1.
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        DirectCast(port, GenericPort).PortConstraint.ReferenceGeometry = CablePort4.Output

        Dim ret As Ingr.SP3D.Common.Middle.BusinessObject = port
        EvaluateCablePort4(ret)

        Return ret
    End Function

    Private Sub EvaluateCablePort4(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)
        DirectCast(port, GenericPort).PortConstraint.PortPlacementType = PortPlacementType.Rotational

        ' Port 4 mirrors port 3 to Z = -B/2 and keeps the same quarter turn about Y.
        Dim translation As Vector = New Vector(CDbl((-DimK.Value)), 0, CDbl(-DimB.Value) * 0.5)
        Dim eulerAngles As Vector = New Vector(0, 1.5707963267948966, 0)
        Dim transformationMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        DirectCast(port, DistributionPort).Location = transformationMatrix.Origin
        DirectCast(port, DistributionPort).NormalVector = transformationMatrix.XAxis
    End Sub

#End Region

#Region "DatumShape"

    ''' <summary>
    ''' Creates the datum shape at the local origin, pointing along X, in the reference-geometry
    ''' aspect. It then runs EvaluateDatumPoint1, so creation and re-evaluation share one placement
    ''' step.
    ''' </summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim location As Position = New Position(CDbl(0), CDbl(0), CDbl(0))
        Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.X, location, False)
        Dim ret As Ingr.SP3D.Common.Middle.BusinessObject = datumShape

        EvaluateDatumPoint1(ret)

        Return ret
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim datum As GenericShape = DirectCast(businessObject, GenericShape)
        Dim location As Position = New Position(CDbl(0), CDbl(0), CDbl(0))
        ' Sets the datum's position to (0, 0, 0) relative to its parent each time it is evaluated.
        SetChildPositonRelativeToParent(datum, location)
    End Sub

#End Region

#Region "Custom Math"

    ''' <summary>
    ''' Arc-Tangent
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ' Returns an angle in radians in the open range -π/2 to π/2; a single ratio carries no
        ' quadrant information.
        Return System.Math.Atan(d)
    End Function

#End Region

#Region "WeightCG"

    ''' <summary>
    ''' Holds a PipePortDef's values in plain fields, which are filled only by the constructor.
    ''' </summary>
    Private Class PipingPort
        Public EndPractice As Long 'Reference Data - Piping: End Practice
        Public EndPreparation As Long 'Reference Data - Piping: End Preparation
        Public EndStandard As Long 'Reference Data - Piping: End Standard
        Public FlangeOrHubOutsideDiameter As Double 'n/u
        Public FlangeOrHubThickness As Double 'n/u
        Public FlangeOrMechanicalGrooveWidth As Double 'n/u
        Public FlangeProjection As Double 'n/u
        Public FlangeProjectionOrSocketOffset As Double 'n/u
        Public FlowDirection As Long 'Function Object Interface: IJFlowDirection
        Public ID As String 'Reference object: PipePortDef
        Public LinerThicknessAtFaceOfFlange As Double 'n/u
        Public LinerThicknessAtInsideDiameter As Double 'n/u
        Public NPD As Double 'Function Object Interface: IJNPD
        Public NPDUnitType As String 'Reference Object: PipePortDef
        Public PipingInsideDiameter As Double 'n/u
        Public PipingOutsideDiameter As Double 'n/u
        Public PipingPointBasis As Long 'Reference Data - Piping: Piping Point Basis
        Public PortIndex As Long 'n/u
        Public PressureRating As Long 'n/u
        Public RaisedFaceOrSocketDiameter As Double 'n/u
        Public RatingPractice As Long 'Reference Data - Piping: Rating Practice
        Public ReinforcedWallThickness As Double 'n/u
        Public SchedulePractice As Long 'Reference Data - Piping: Schedule Practice
        Public ScheduleThickness As Long 'Reference Data - Piping: Schedule Thickness
        Public SeatingDepth As Double 'n/u
        Public SeatingOrGrooveOrSocketDepth As Double 'n/u
        Public TerminationClass As Long 'Reference Data - Piping: Termination Class
        Public TerminationSubClass As Long 'Reference Data - Piping: Termination Sub-Class
        Public WallThicknessOrGrooveSetback As Double 'n/u
        Public Sub New(ByVal pipePortDef As PipePortDef)

            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are copied only when TerminationClass is 5 and are
            ' zero for any other class. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth always keep the definition's raw values.
            If (pipePortDef.TerminationClass = 5) Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            ' The flow direction is stored as its integer value in a Long field.
            Me.FlowDirection = CInt(pipePortDef.FlowDirection)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The NPD is split into its size and its unit, held in two separate fields.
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

#Region "CommonWeightCG"

    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region

#End Region

#Region "Equipment Data Members"

    ' Declare equipment member variables and properties here
    Private _equipment As Equipment

    ' ---------Symbol Inputs---------

    <InputCatalogPart(1)> Public InputCatalogPart As Ingr.SP3D.Common.Middle.InputCatalogPart

    ' Range Check: Dim_A: 0<=0.654050m<=2.5908
    <InputDouble(2, "DimA", "A", 0.65405)> Public DimA As InputDouble

    ' Range Check: Dim_B: 0<=0.628650m<=2.39
    <InputDouble(3, "DimB", "B", 0.62865)> Public DimB As InputDouble

    ' Range Check: Dim_C: 0<=0.683260m<=2.47
    <InputDouble(4, "DimC", "C", 0.68326)> Public DimC As InputDouble

    ' Range Check: Dim_D: 0<=0.152400m<=1.5748
    <InputDouble(5, "DimD", "D", 0.1524)> Public DimD As InputDouble

    ' Range Check: Dim_E: 0<=0.330962m<=1.0415
    <InputDouble(6, "DimE", "E", 0.330962)> Public DimE As InputDouble

    ' Range Check: Dim_F: 0<=0.375412m<=1.0889
    <InputDouble(7, "DimF", "F", 0.375412)> Public DimF As InputDouble

    ' Range Check: Dim_G: 0<=0.308102m<=1.1151
    <InputDouble(8, "DimG", "G", 0.308102)> Public DimG As InputDouble

    ' Range Check: Dim_J: 0<=0.05080m<=2
    <InputDouble(9, "DimJ", "J", 0.0508)> Public DimJ As InputDouble

    ' Range Check: Dim_K: 0<=0.082550m<=1.1875
    <InputDouble(10, "DimK", "K", 0.08255)> Public DimK As InputDouble

    ' Range Check: Dim_L: 0<=0.079502m<=2.2225
    <InputDouble(11, "DimL", "L", 0.079502)> Public DimL As InputDouble

    ' Range Check: Dim_M: 0<=0.260350m<=1.1453
    <InputDouble(12, "DimM", "G", 0.26035)> Public DimM As InputDouble

    ' Range Check: Dim_P: 0<=0.558800m<=2
    <InputDouble(13, "DimP", "P", 0.5588)> Public DimP As InputDouble

    ' Symbol Output Definitions

    ' AssemblyOutput 1
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.AlwaysCreateAndDelete)> <AssemblyOutput(1, "DatumPoint1")> Public DatumPoint1 As AssemblyOutput

    ' AssemblyOutput 2
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.NeverCreateAutomaticallyButDeleteAutomatically)> <AssemblyOutput(2, "CablePort1")> Public CablePort1 As AssemblyOutput

    ' AssemblyOutput 3
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.NeverCreateAutomaticallyButDeleteAutomatically)> <AssemblyOutput(3, "CablePort2")> Public CablePort2 As AssemblyOutput

    ' AssemblyOutput 4
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.NeverCreateAutomaticallyButDeleteAutomatically)> <AssemblyOutput(4, "CablePort3")> Public CablePort3 As AssemblyOutput

    ' AssemblyOutput 5
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.NeverCreateAutomaticallyButDeleteAutomatically)> <AssemblyOutput(5, "CablePort4")> Public CablePort4 As AssemblyOutput

    ' Graphic Aspects
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition


#End Region
End Class
