Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' The FMVAL symbol class
''' </summary>
<CacheOption(CacheOptionType.Transient), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class FMVAL : Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG
    'private members
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment

    'Inputs and outputs
    ''' <summary>
    ''' Input Part data for the equipment.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Inputs are read by their index. The defaults give every output a positive size.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.01397)> Public DimBoltDia As InputDouble
    ''' <summary>
    ''' 254 / 1000 = 0.254. Bolts sit at half this spacing on either side.
    ''' </summary>
    <InputDouble(3, "DimBoltDistH", "Bolting Horizontal Distance", 254 / 1000)> Public DimBoltDistH As InputDouble
    <InputDouble(4, "DimBoltDistV", "Bolting Vertical Distance", 127 / 1000)> Public DimBoltDistV As InputDouble
    ''' <summary>
    ''' DimBrL must exceed DimL for the arms Box3 and Box5 to exist. Several offsets use DimBrL
    ''' - 0.9 * DimL.
    ''' </summary>
    <InputDouble(5, "DimBrL", "Bracket Length", 0.4572)> Public DimBrL As InputDouble
    <InputDouble(6, "DimL", "LED Length", 0.38989)> Public DimL As InputDouble
    <InputDouble(7, "DimLedBrack", "LED Face to Bracket End", 0.438912)> Public DimLedBrack As InputDouble
    ''' <summary>
    ''' DimThk must be positive. Every guarded Box, Cylinder and LEDBox1 test reduces to DimThk
    ''' &gt; 0. The TruncatedRectangularPrism and LEDTRB1 outputs are built with no check.
    ''' </summary>
    <InputDouble(8, "DimThk", "LED Thickness", 0.171704)> Public DimThk As InputDouble
    ''' <summary>
    ''' LEDBox2 to LEDBox4 are created only when DimW &gt; 0.
    ''' </summary>
    <InputDouble(9, "DimW", "LED Width", 0.6096)> Public DimW As InputDouble
    ''' <summary>
    ''' Used directly as an Euler angle, so the value is in radians. It is negated and applied
    ''' about Y at the lamp pivot only.
    ''' </summary>
    <InputDouble(10, "DimRotAngle", "LED Rotation Angle", 0)> Public DimRotAngle As InputDouble

    ''' <summary>
    ''' This output is created and kept in EvaluateAssembly, not in ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.doNotCreate)> Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' All ConstructOutputs geometry goes into this aspect under fixed keys. DatumPoint1 is not
    ''' stored here.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Computes the matrix from it's translation and rotation vector
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' Angle consists of x, y, z in order
        Dim c1 = Math.Sin(eulerAngles.Y / 2)
        ' Each angle is halved. c1 and c2 are the sine and cosine of half Y, c3 and c4 of half
        ' Z, c5 and c6 of half X. Angles are in radians.
        Dim c2 = Math.Cos(eulerAngles.Y / 2)
        Dim c3 = Math.Sin(eulerAngles.Z / 2)
        Dim c4 = Math.Cos(eulerAngles.Z / 2)
        Dim c5 = Math.Sin(eulerAngles.X / 2)
        Dim c6 = Math.Cos(eulerAngles.X / 2)

        Dim c2c4 = c2 * c4
        Dim c1c3 = c1 * c3

        ' These four values form a unit quaternion in which z plays the scalar part. With all
        ' angles 0, z = 1 and w = x = y = 0.
        Dim w = c5 * c2c4 - c6 * c1c3
        Dim x = c6 * c1 * c4 + c5 * c2 * c3
        Dim y = c6 * c2 * c3 - c5 * c1 * c4
        Dim z = c6 * c2c4 + c5 * c1c3

        Dim result As New Matrix4X4
        ' Entries 0 to 10 hold the rotation. With all angles 0 the diagonal is 1 and the rest
        ' 0. With Y = -π alone, x = -1 and the others are about 0, so entries 0, 5 and 10
        ' become -1, 1 and -1: a half turn about Y that reverses X and Z.
        result.SetIndexValue(0, z * z + w * w - x * x - y * y)
        result.SetIndexValue(1, 2 * (w * x + z * y))
        result.SetIndexValue(2, 2 * (w * y - z * x))
        result.SetIndexValue(3, 0)

        result.SetIndexValue(4, 2 * (w * x - z * y))
        result.SetIndexValue(5, z * z - w * w + x * x - y * y)
        result.SetIndexValue(6, 2 * (x * y + z * w))
        result.SetIndexValue(7, 0)

        result.SetIndexValue(8, 2 * (w * y + z * x))
        result.SetIndexValue(9, 2 * (x * y - z * w))
        result.SetIndexValue(10, z * z - w * w - x * x + y * y)
        result.SetIndexValue(11, 0)

        ' Entries 12 to 14 carry the translation, and 3, 7 and 11 stay 0 with 15 = 1. The
        ' translation is not rotated by eulerAngles, so each part turns about its own local
        ' origin and is then moved.
        result.SetIndexValue(12, translation.X)
        result.SetIndexValue(13, translation.Y)
        result.SetIndexValue(14, translation.Z)
        result.SetIndexValue(15, 1)

        ' The value returned is always a Matrix4X4, which callers store in Matrix4X4
        ' variables.
        Return result

    End Function ' Matrix creation logic for LED

    ''' <summary>
    ''' Constructs the output.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim helper As Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper = New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper()
            Dim translationMatrix As Matrix4X4 = New Ingr.SP3D.Common.Middle.Matrix4X4()
            Dim mount As Matrix4X4 = New Ingr.SP3D.Common.Middle.Matrix4X4()
            Dim mtrxSymb As Matrix4X4 = New Ingr.SP3D.Common.Middle.Matrix4X4()
            Dim tran As Vector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim rot As Vector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            ' Zero translation and zero angles give the identity. mtrxSymb keeps that value
            ' for every bracket part, so mtrxSymb * mount equals mount until the lamp section
            ' overwrites mtrxSymb.
            mtrxSymb = Me.GetTransformationMatrix(tran, rot)


            'Setting the origin

            'Creating Base Body


            'Creating Base Body
            'Creating Base Body
            'Creating Base Body
            'Creating Base Body
            'Creating Base Body


            If (DimThk.Value * 0.05 > 0) Then
                Dim rightVertical As Projection3d
                tran = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                ' The half turn about Y reverses X and Z, so the +X projection below is
                ' flipped.
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, 0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the inport matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim cs As Collection(Of Position)
                cs = New Collection(Of Position)
                ' S = (DimBrL - 0.9 * DimL) / 2 + 0.0525 * DimThk, about 0.0622 with defaults,
                ' recurs throughout. The Y extent is DimBrL - 2 * cos 45° * S = 0.4572 -
                ' 0.0879 = 0.3693, giving ±0.1846 in Y and ±0.0914 (0.15 * DimW) in Z.
                cs.Add(New Position(0, -(DimBrL.Value - Math.Cos(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) * 2.0) / 2.0, -(DimW.Value * 0.3) / 2.0, False))
                cs.Add(New Position(0, (DimBrL.Value - Math.Cos(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) * 2.0) / 2.0, -(DimW.Value * 0.3) / 2.0, False))
                cs.Add(New Position(0, (DimBrL.Value - Math.Cos(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) * 2.0) / 2.0, DimW.Value * 0.3 / 2.0, False))
                cs.Add(New Position(0, -(DimBrL.Value - Math.Cos(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) * 2.0) / 2.0, DimW.Value * 0.3 / 2.0, False))
                ' The fifth position repeats the first so the rectangle is closed. Every
                ' profile below follows the same rule.
                cs.Add(New Position(0, -(DimBrL.Value - Math.Cos(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) * 2.0) / 2.0, -(DimW.Value * 0.3) / 2.0, False))
                ' The thickness is 0.05 * DimThk (0.0086), the same as the bolt length.
                rightVertical = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(cs), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value * 0.05, True)
                rightVertical.Transform(mount)

                SimplePhysical.Outputs("Box1") = rightVertical
            End If

            'Creating Axial Bracket Part
            'Creating Axial Bracket Part
            'Creating Axial Bracket Part
            'Creating Axial Bracket Part
            'Creating Axial Bracket Part


            If ((DimBrL.Value - DimL.Value) / 2.0 / Math.Sin(0.7853981633974485) - Math.Cos(0.7853981633974485) * (DimThk.Value * 0.07) > 0) Then
                ' The test is the arm length itself: (DimBrL - DimL) / 2 / sin 45° - cos 45° *
                ' 0.07 * DimThk. With defaults that is 0.0476 - 0.0085 = 0.0391. When DimBrL
                ' does not exceed DimL by enough, neither Box3 nor Box5 is produced.
                Dim rightTop As Projection3d
                ' With defaults X ≈ -0.0030 - 0.0440 - 0.2633 + 0.0061 = -0.3043 and Y =
                ' 0.0030 - 0.2286 = -0.2256.
                tran = New Ingr.SP3D.Common.Middle.Vector(-Math.Cos(Math.PI / 4.0) * (DimThk.Value * 0.05) / 2.0 - Math.Sin(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) - DimLedBrack.Value * 0.6 + Math.Cos(Math.PI / 4.0) * (DimThk.Value * 0.05), Math.Cos(0.7853981633974485) * (DimThk.Value * 0.05 / 2.0) - DimBrL.Value / 2.0, 0)
                ' Box5 uses the same X with Y negated and the Z angle negated, so the two arms
                ' mirror each other across Y = 0.
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, -Math.PI / 4.0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the inport matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim cs As Collection(Of Position)
                cs = New Collection(Of Position)
                ' The profile is 0.05 * DimThk by 0.125 * DimW (0.0086 by 0.0762), the same
                ' for both arms and Box4 and Box6.
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                cs.Add(New Position(0, DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                cs.Add(New Position(0, DimThk.Value * 0.05 / 2.0, DimW.Value * 0.125 / 2.0, False))
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, DimW.Value * 0.125 / 2.0, False))
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                ' The projection length is the same expression as the guard, so it is always
                ' positive here.
                rightTop = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(cs), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), (DimBrL.Value - DimL.Value) / 2.0 / Math.Sin(0.7853981633974485) - Math.Cos(0.7853981633974485) * (DimThk.Value * 0.07), True)
                rightTop.Transform(mount)

                SimplePhysical.Outputs("Box3") = rightTop
            End If

            'Creating Base Body
            'Creating Base Body
            'Creating Base Body
            'Creating Base Body
            'Creating Base Body


            If (DimThk.Value * 0.29 > 0) Then
                Dim middleVertical As Projection3d
                ' The X term reuses the arm-length expression from the Box3 test, so a change
                ' there must be copied here and to Box6. With defaults X is about -0.3289. Y =
                ' -(0.05 * DimThk / 2 + DimL / 2) = -0.1992, half a plate beyond the lamp end.
                tran = New Ingr.SP3D.Common.Middle.Vector(-Math.Sin(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) - DimLedBrack.Value * 0.6 - Math.Cos(0.7853981633974485) * (((DimBrL.Value - DimL.Value) / 2.0) / Math.Sin(0.7853981633974485) - Math.Cos(0.7853981633974485) * (DimThk.Value * 0.07)) + Math.Cos(0.7853981633974485) * (DimThk.Value * 0.05), -DimThk.Value * 0.05 / 2.0 - DimL.Value / 2.0, 0)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, 0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the inport matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim cs As Collection(Of Position)
                cs = New Collection(Of Position)
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                cs.Add(New Position(0, DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                cs.Add(New Position(0, DimThk.Value * 0.05 / 2.0, DimW.Value * 0.125 / 2.0, False))
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, DimW.Value * 0.125 / 2.0, False))
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                ' The length is 0.29 * DimThk (0.0498).
                middleVertical = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(cs), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value * 0.29, True)
                middleVertical.Transform(mount)

                SimplePhysical.Outputs("Box4") = middleVertical
            End If

            'Creating Axial Bracket Part
            'Creating Axial Bracket Part
            'Creating Axial Bracket Part
            'Creating Axial Bracket Part
            'Creating Axial Bracket Part


            If ((DimBrL.Value - DimL.Value) / 2.0 / Math.Sin(0.7853981633974485) - Math.Cos(0.7853981633974485) * (DimThk.Value * 0.07) > 0) Then
                Dim leftTop As Projection3d
                ' This is the mirror of Box3: Y is +0.2256 with defaults.
                tran = New Ingr.SP3D.Common.Middle.Vector(-Math.Cos(Math.PI / 4.0) * (DimThk.Value * 0.05) / 2.0 - Math.Sin(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) - DimLedBrack.Value * 0.6 + Math.Cos(Math.PI / 4.0) * (DimThk.Value * 0.05), -(Math.Cos(0.7853981633974485) * (DimThk.Value * 0.05 / 2.0) - DimBrL.Value / 2.0), 0)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, Math.PI / 4.0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the inport matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim cs As Collection(Of Position)
                cs = New Collection(Of Position)
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                cs.Add(New Position(0, DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                cs.Add(New Position(0, DimThk.Value * 0.05 / 2.0, DimW.Value * 0.125 / 2.0, False))
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, DimW.Value * 0.125 / 2.0, False))
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                leftTop = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(cs), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), (DimBrL.Value - DimL.Value) / 2.0 / Math.Sin(0.7853981633974485) - Math.Cos(0.7853981633974485) * (DimThk.Value * 0.07), True)
                leftTop.Transform(mount)

                SimplePhysical.Outputs("Box5") = leftTop
            End If

            'Creating Base Body
            'Creating Base Body
            'Creating Base Body
            'Creating Base Body
            'Creating Base Body


            If (DimThk.Value * 0.29 > 0) Then
                Dim leftVertical As Projection3d
                ' This is the mirror of Box4: Y is +0.1992 with defaults.
                tran = New Ingr.SP3D.Common.Middle.Vector(-Math.Sin(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) - DimLedBrack.Value * 0.6 - Math.Cos(0.7853981633974485) * (((DimBrL.Value - DimL.Value) / 2.0) / Math.Sin(0.7853981633974485) - Math.Cos(0.7853981633974485) * (DimThk.Value * 0.07)) + Math.Cos(0.7853981633974485) * (DimThk.Value * 0.05), DimThk.Value * 0.05 / 2.0 + DimL.Value / 2.0, 0)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, 0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the inport matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim cs As Collection(Of Position)
                cs = New Collection(Of Position)
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                cs.Add(New Position(0, DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                cs.Add(New Position(0, DimThk.Value * 0.05 / 2.0, DimW.Value * 0.125 / 2.0, False))
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, DimW.Value * 0.125 / 2.0, False))
                cs.Add(New Position(0, -DimThk.Value * 0.05 / 2.0, -(DimW.Value * 0.125) / 2.0, False))
                leftVertical = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(cs), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value * 0.29, True)
                leftVertical.Transform(mount)

                SimplePhysical.Outputs("Box6") = leftVertical
            End If

            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part


            If (DimThk.Value * 0.05 > 0) Then
                Dim leftEndCap As Geometry3d
                ' This X is the same expression as the lamp pivot X (-0.3788 with defaults),
                ' so the end caps sit on the pivot line. Change both together. Y = -DimL / 2 =
                ' -0.1949 puts the cap at one end of the lamp length.
                tran = New Ingr.SP3D.Common.Middle.Vector(-DimLedBrack.Value + DimThk.Value * 0.35, -DimL.Value / 2.0, 0)
                ' The two caps differ only in the sign of Y and of the Z quarter turn.
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, Math.PI / 2.0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the import matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' The radius 0.0625 * DimW (0.0381) is half the arm profile depth. The length
                ' is 0.05 * DimThk.
                leftEndCap = helper.CreateCylinder(Me.OccurrenceConnection, DimW.Value * 0.125 / 2.0, DimThk.Value * 0.05)
                leftEndCap.Transform(mount)

                SimplePhysical.Outputs("Cylinder1") = leftEndCap
            End If

            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part


            If (DimThk.Value * 0.05 > 0) Then
                Dim rightEndCap As Geometry3d
                tran = New Ingr.SP3D.Common.Middle.Vector(-DimLedBrack.Value + DimThk.Value * 0.35, DimL.Value / 2.0, 0)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, -Math.PI / 2.0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the import matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                rightEndCap = helper.CreateCylinder(Me.OccurrenceConnection, DimW.Value * 0.125 / 2.0, DimThk.Value * 0.05)
                rightEndCap.Transform(mount)

                SimplePhysical.Outputs("Cylinder2") = rightEndCap
            End If

            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part


            If (DimThk.Value * 0.05 > 0) Then
                Dim boltOne As Geometry3d
                ' The four bolts take the four sign combinations of ±DimBoltDistH / 2 in Y and
                ' ±DimBoltDistV / 2 in Z, which is ±0.127 and ±0.0635 with defaults. All four
                ' lie in the X = 0 plane.
                tran = New Ingr.SP3D.Common.Middle.Vector(0, DimBoltDistH.Value / 2.0, DimBoltDistV.Value / 2.0)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, 0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the import matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' The guard tests only DimThk. DimBoltDia enters the radius (0.006985) as
                ' given.
                boltOne = helper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2.0, DimThk.Value * 0.05)
                boltOne.Transform(mount)

                SimplePhysical.Outputs("Cylinder3") = boltOne
            End If

            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part


            If (DimThk.Value * 0.05 > 0) Then
                Dim boltTwo As Geometry3d
                ' This bolt sits diagonally opposite boltOne.
                tran = New Ingr.SP3D.Common.Middle.Vector(0, -DimBoltDistH.Value / 2.0, -DimBoltDistV.Value / 2.0)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, 0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the import matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                boltTwo = helper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2.0, DimThk.Value * 0.05)
                boltTwo.Transform(mount)

                SimplePhysical.Outputs("Cylinder4") = boltTwo
            End If

            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part


            If (DimThk.Value * 0.05 > 0) Then
                Dim boltThree As Geometry3d
                ' This corner is +Y, -Z.
                tran = New Ingr.SP3D.Common.Middle.Vector(0, DimBoltDistH.Value / 2.0, -DimBoltDistV.Value / 2.0)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, 0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the import matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                boltThree = helper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2.0, DimThk.Value * 0.05)
                boltThree.Transform(mount)

                SimplePhysical.Outputs("Cylinder5") = boltThree
            End If

            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part
            'Creating Cylinder Part


            If (DimThk.Value * 0.05 > 0) Then
                Dim boltfour As Geometry3d
                ' This corner is -Y, +Z.
                tran = New Ingr.SP3D.Common.Middle.Vector(0, -DimBoltDistH.Value / 2.0, DimBoltDistV.Value / 2.0)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, 0)
                mount = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the import matrix is first multiplied.
                mount = mtrxSymb * mount
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                boltfour = helper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2.0, DimThk.Value * 0.05)
                boltfour.Transform(mount)

                SimplePhysical.Outputs("Cylinder6") = boltfour
            End If

            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part


            Dim _bHasTruncatedRectangularPrism1 As Boolean = True
            Dim truncatedRectangularPrism1 As Geometry3d
            ' With defaults Y ≈ 0.0030 + 0.0440 - 0.2286 = -0.1816, and X ≈ -0.0030.
            tran = New Ingr.SP3D.Common.Middle.Vector(-Math.Cos(0.7853981633974485) * (DimThk.Value * 0.05 / 2.0), Math.Cos(0.7853981633974485) * (DimThk.Value * 0.05 / 2.0) + Math.Cos(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) - DimBrL.Value / 2.0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, Math.PI / 4)
            mount = Me.GetTransformationMatrix(tran, rot)
            'Make sure that the inport matrix is first multiplied.
            mount = mtrxSymb * mount
            'Set the active matrix before creating any cylinder or torus

            helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            ' Sizes with defaults are 0.0086, 0.1829 (Box1's depth), 0.0086, 0.127
            ' (DimBoltDistV) and height S = 0.0622.
            truncatedRectangularPrism1 = helper.CreateTrapezoid(Me.OccurrenceConnection, DimThk.Value * 0.05, DimW.Value * 0.3, DimThk.Value * 0.05, DimBoltDistV.Value, ((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525, True)
            ' The constant matrix has a single 1 in each row in a cyclic pattern, so it only
            ' reorders the trapezoid's axes, with no scale or offset. The same constant is
            ' used for all four prisms and LEDTRB1.
            truncatedRectangularPrism1.Transform(mount * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            SimplePhysical.Outputs("TruncatedRectangularPrism1") = truncatedRectangularPrism1

            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part


            Dim _bHasTruncatedRectangularPrism2 As Boolean = True
            Dim truncatedRectangularPrism2 As Geometry3d
            ' X = -sin 45° * S (-0.0440) and Y = 0.0043 - 0.2286 = -0.2243, with no Z turn.
            tran = New Ingr.SP3D.Common.Middle.Vector(-Math.Sin(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525), DimThk.Value * 0.05 / 2.0 - DimBrL.Value / 2.0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, 0)
            mount = Me.GetTransformationMatrix(tran, rot)
            'Make sure that the inport matrix is first multiplied.
            mount = mtrxSymb * mount
            'Set the active matrix before creating any cylinder or torus

            helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            ' The 0.125 * DimW width (0.0762) matches the arm profile. The length 0.6 *
            ' DimLedBrack (0.2633) is the same term subtracted in the Box3 to Box6 X offsets.
            truncatedRectangularPrism2 = helper.CreateTrapezoid(Me.OccurrenceConnection, DimThk.Value * 0.05, DimBoltDistV.Value, DimThk.Value * 0.05, DimW.Value * 0.125, DimLedBrack.Value * 0.6, True)
            truncatedRectangularPrism2.Transform(mount * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            SimplePhysical.Outputs("TruncatedRectangularPrism2") = truncatedRectangularPrism2

            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part


            Dim _bHasTruncatedRectangularPrism3 As Boolean = True
            Dim truncatedRectangularPrism3 As Geometry3d
            ' This is the mirror of prism 1: Y is negated (+0.1816) and the Z angle is -45°.
            tran = New Ingr.SP3D.Common.Middle.Vector(-Math.Cos(0.7853981633974485) * (DimThk.Value * 0.05 / 2.0), -(Math.Cos(0.7853981633974485) * (DimThk.Value * 0.05 / 2.0) + Math.Cos(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525) - DimBrL.Value / 2.0), 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, -Math.PI / 4)
            mount = Me.GetTransformationMatrix(tran, rot)
            'Make sure that the inport matrix is first multiplied.
            mount = mtrxSymb * mount
            'Set the active matrix before creating any cylinder or torus

            helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            truncatedRectangularPrism3 = helper.CreateTrapezoid(Me.OccurrenceConnection, DimThk.Value * 0.05, DimW.Value * 0.3, DimThk.Value * 0.05, DimBoltDistV.Value, ((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525, True)
            truncatedRectangularPrism3.Transform(mount * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            SimplePhysical.Outputs("TruncatedRectangularPrism3") = truncatedRectangularPrism3

            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part
            'Creating TruncatedRectangularPrism Part


            Dim _bHasTruncatedRectangularPrism4 As Boolean = True
            Dim truncatedRectangularPrism4 As Geometry3d
            ' This is the mirror of prism 2: Y is +0.2243.
            tran = New Ingr.SP3D.Common.Middle.Vector(-Math.Sin(Math.PI / 4.0) * (((DimBrL.Value - DimL.Value * 0.9) / 2.0) + DimThk.Value * 0.0525), -DimThk.Value * 0.05 / 2.0 + DimBrL.Value / 2.0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI, 0)
            mount = Me.GetTransformationMatrix(tran, rot)
            'Make sure that the inport matrix is first multiplied.
            mount = mtrxSymb * mount
            'Set the active matrix before creating any cylinder or torus

            helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            truncatedRectangularPrism4 = helper.CreateTrapezoid(Me.OccurrenceConnection, DimThk.Value * 0.05, DimBoltDistV.Value, DimThk.Value * 0.05, DimW.Value * 0.125, DimLedBrack.Value * 0.6, True)
            truncatedRectangularPrism4.Transform(mount * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            SimplePhysical.Outputs("TruncatedRectangularPrism4") = truncatedRectangularPrism4

            'Calculating Port Location and Orientation at Bracket Base
            'Calculating Port Location and Orientation at Bracket Base
            'Calculating Port Location and Orientation at Bracket Base
            'Calculating Port Location and Orientation at Bracket Base
            'Calculating Port Location and Orientation at Bracket Base


            tran = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value * 0.65 - (DimLedBrack.Value - DimThk.Value), 0, 0)
            ' Pivot X = -0.65 * DimThk - (DimLedBrack - DimThk) = -DimLedBrack + 0.35 *
            ' DimThk, which is -0.3788 with the defaults. The lamp turns about Y by
            ' -DimRotAngle at that point.
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -DimRotAngle.Value, 0)
            ' From here mount is the lamp pivot, and mtrxSymb is reused for each lamp part as
            ' mount times a local placement. All lamp parts therefore tilt together, while the
            ' bracket parts above, placed with the identity, stay fixed. Any bracket part must
            ' be built before this point.
            mount = Me.GetTransformationMatrix(tran, rot)

            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View


            If (DimThk.Value * 0.05 > 0) Then
                Dim ledSideViewOneBody As Projection3d
                ' Local X of -0.35 * DimThk cancels the pivot's +0.35 * DimThk. At zero tilt
                ' the plate starts at X = -DimLedBrack (-0.4389). Z is offset by 0.0625 * DimW
                ' (0.0381), the same as LEDBox3, LEDBox4 and LEDTRB1.
                tran = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value * 0.35, 0, DimW.Value * 0.0625)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                ' mtrxSymb stops being the identity here.
                mtrxSymb = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the inport matrix is first multiplied.
                mtrxSymb = mount * mtrxSymb
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim cs As Collection(Of Position)
                cs = New Collection(Of Position)
                cs.Add(New Position(0, -DimL.Value / 2.0, -DimW.Value / 2.0, False))
                cs.Add(New Position(0, DimL.Value / 2.0, -DimW.Value / 2.0, False))
                cs.Add(New Position(0, DimL.Value / 2.0, DimW.Value / 2.0, False))
                cs.Add(New Position(0, -DimL.Value / 2.0, DimW.Value / 2.0, False))
                cs.Add(New Position(0, -DimL.Value / 2.0, -DimW.Value / 2.0, False))
                ledSideViewOneBody = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(cs), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimThk.Value * 0.05, True)
                ledSideViewOneBody.Transform(mtrxSymb)

                SimplePhysical.Outputs("LEDBox1") = ledSideViewOneBody
            End If

            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View


            If (DimW.Value * 0.25 > 0) Then
                Dim ledSideViewBaseBody As Projection3d
                ' X = 0.475 * DimThk - 0.3 * DimThk = 0.175 * DimThk (0.0300). Z = -0.4375 *
                ' DimW (-0.2667), which is 0.5 * DimW below LEDBox4.
                tran = New Ingr.SP3D.Common.Middle.Vector((DimThk.Value * 0.95 / 2.0) - (DimThk.Value * 0.3), 0, -DimW.Value * 0.4375)
                ' A Y angle of -π/2 gives entry 2 = 1, entry 8 = -1, and entries 0 and 10 = 0,
                ' a quarter turn that swaps the roles of X and Z.
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI / 2.0, 0)
                mtrxSymb = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the inport matrix is first multiplied.
                mtrxSymb = mount * mtrxSymb
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim cs As Collection(Of Position)
                cs = New Collection(Of Position)
                ' The profile is DimL by 0.95 * DimThk (0.3899 by 0.1631), the same as
                ' LEDBox4.
                cs.Add(New Position(0, -DimL.Value / 2.0, -(DimThk.Value * 0.95) / 2.0, False))
                cs.Add(New Position(0, DimL.Value / 2.0, -(DimThk.Value * 0.95) / 2.0, False))
                cs.Add(New Position(0, DimL.Value / 2.0, DimThk.Value * 0.95 / 2.0, False))
                cs.Add(New Position(0, -DimL.Value / 2.0, DimThk.Value * 0.95 / 2.0, False))
                cs.Add(New Position(0, -DimL.Value / 2.0, -(DimThk.Value * 0.95) / 2.0, False))
                ' The length is 0.25 * DimW (0.1524).
                ledSideViewBaseBody = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(cs), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimW.Value * 0.25, True)
                ledSideViewBaseBody.Transform(mtrxSymb)

                SimplePhysical.Outputs("LEDBox2") = ledSideViewBaseBody
            End If

            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View


            If (DimW.Value * 0.35 > 0) Then
                Dim ledSideViewMidBody As Projection3d
                ' X = 0.5 * DimThk (0.0859). The profile is DimL by 0.3 * DimThk, and the
                ' length is 0.35 * DimW (0.2134).
                tran = New Ingr.SP3D.Common.Middle.Vector((DimThk.Value * 0.15) + (DimThk.Value * 0.35), 0, DimW.Value * 0.0625)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI / 2.0, 0)
                mtrxSymb = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the inport matrix is first multiplied.
                mtrxSymb = mount * mtrxSymb
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim cs As Collection(Of Position)
                cs = New Collection(Of Position)
                cs.Add(New Position(0, -DimL.Value / 2.0, -(DimThk.Value * 0.3) / 2.0, False))
                cs.Add(New Position(0, DimL.Value / 2.0, -(DimThk.Value * 0.3) / 2.0, False))
                cs.Add(New Position(0, DimL.Value / 2.0, DimThk.Value * 0.3 / 2.0, False))
                cs.Add(New Position(0, -DimL.Value / 2.0, DimThk.Value * 0.3 / 2.0, False))
                cs.Add(New Position(0, -DimL.Value / 2.0, -(DimThk.Value * 0.3) / 2.0, False))
                ledSideViewMidBody = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(cs), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimW.Value * 0.35, True)
                ledSideViewMidBody.Transform(mtrxSymb)

                SimplePhysical.Outputs("LEDBox3") = ledSideViewMidBody
            End If

            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View
            'Creating LED Side View


            If (DimW.Value * 0.25 > 0) Then
                Dim ledSideVieeTopBody As Projection3d
                ' Same X, profile and length as LEDBox2. Only Z differs: 0.0625 * DimW against
                ' -0.4375 * DimW.
                tran = New Ingr.SP3D.Common.Middle.Vector((DimThk.Value * 0.95 / 2.0) - (DimThk.Value * 0.3), 0, DimW.Value * 0.0625)
                rot = New Ingr.SP3D.Common.Middle.Vector(0, -Math.PI / 2.0, 0)
                mtrxSymb = Me.GetTransformationMatrix(tran, rot)
                'Make sure that the inport matrix is first multiplied.
                mtrxSymb = mount * mtrxSymb
                'Set the active matrix before creating any cylinder or torus

                helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim cs As Collection(Of Position)
                cs = New Collection(Of Position)
                cs.Add(New Position(0, -DimL.Value / 2.0, -(DimThk.Value * 0.95) / 2.0, False))
                cs.Add(New Position(0, DimL.Value / 2.0, -(DimThk.Value * 0.95) / 2.0, False))
                cs.Add(New Position(0, DimL.Value / 2.0, DimThk.Value * 0.95 / 2.0, False))
                cs.Add(New Position(0, -DimL.Value / 2.0, DimThk.Value * 0.95 / 2.0, False))
                cs.Add(New Position(0, -DimL.Value / 2.0, -(DimThk.Value * 0.95) / 2.0, False))
                ledSideVieeTopBody = New Ingr.SP3D.Common.Middle.Projection3d(New LineString3d(cs), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimW.Value * 0.25, True)
                ledSideVieeTopBody.Transform(mtrxSymb)

                SimplePhysical.Outputs("LEDBox4") = ledSideVieeTopBody
            End If

            'Creating LED Truncated
            'Creating LED Truncated
            'Creating LED Truncated
            'Creating LED Truncated
            'Creating LED Truncated


            Dim _bHasLedTrbody As Boolean = True
            Dim ledTrbody As Geometry3d
            ' Local X = -0.3 * DimThk is LEDBox1's offset plus LEDBox1's thickness of 0.05 *
            ' DimThk.
            tran = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value * 0.3, 0, DimW.Value * 0.0625)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            mtrxSymb = Me.GetTransformationMatrix(tran, rot)
            'Make sure that the inport matrix is first multiplied.
            mtrxSymb = mount * mtrxSymb
            'Set the active matrix before creating any cylinder or torus

            helper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            ' Sizes with defaults are 0.3899, 0.6096, 0.3899, 0.5791 and height 0.4 * DimThk =
            ' 0.0687. No guard applies.
            ledTrbody = helper.CreateTrapezoid(Me.OccurrenceConnection, DimL.Value, DimW.Value, DimL.Value, DimW.Value * 0.95, DimThk.Value * 0.4, True)
            ledTrbody.Transform(mtrxSymb * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            SimplePhysical.Outputs("LEDTRB1") = ledTrbody

            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY


            tran = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            mtrxSymb = Me.GetTransformationMatrix(tran, rot)
            tran = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value * 0.65 - (DimLedBrack.Value - DimThk.Value), 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -DimRotAngle.Value, 0)
            mount = Me.GetTransformationMatrix(tran, rot)

            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY


            tran = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            mtrxSymb = Me.GetTransformationMatrix(tran, rot)
            tran = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value * 0.65 - (DimLedBrack.Value - DimThk.Value), 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -DimRotAngle.Value, 0)
            mount = Me.GetTransformationMatrix(tran, rot)

            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY


            tran = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            mtrxSymb = Me.GetTransformationMatrix(tran, rot)
            tran = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value * 0.65 - (DimLedBrack.Value - DimThk.Value), 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -DimRotAngle.Value, 0)
            mount = Me.GetTransformationMatrix(tran, rot)

            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY


            tran = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            mtrxSymb = Me.GetTransformationMatrix(tran, rot)
            tran = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value * 0.65 - (DimLedBrack.Value - DimThk.Value), 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -DimRotAngle.Value, 0)
            mount = Me.GetTransformationMatrix(tran, rot)

            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY


            tran = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            mtrxSymb = Me.GetTransformationMatrix(tran, rot)
            tran = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value * 0.65 - (DimLedBrack.Value - DimThk.Value), 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -DimRotAngle.Value, 0)
            mount = Me.GetTransformationMatrix(tran, rot)

            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY
            'Applying RotationY


            tran = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            mtrxSymb = Me.GetTransformationMatrix(tran, rot)
            tran = New Ingr.SP3D.Common.Middle.Vector(-DimThk.Value * 0.65 - (DimLedBrack.Value - DimThk.Value), 0, 0)
            rot = New Ingr.SP3D.Common.Middle.Vector(0, -DimRotAngle.Value, 0)
            mount = Me.GetTransformationMatrix(tran, rot)

        Catch ex As Exception
            ' Throw with no argument rethrows the same exception and keeps its stack trace.
            Throw
        End Try
    End Sub


#Region "Physical Connections Information"

    'The class contains the port information defined by the part data.

    Private Class PipingPort
        ''' <summary>
        ''' The class holds a flat copy of the port definition's values, read once in the
        ''' constructor. Catalog codes are stored as Long.
        ''' </summary>
        Public EndPractice, EndPreparation, EndStandard As Long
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
        Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard

            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only for TerminationClass 5 are FlangeProjection and SeatingDepth taken from the
            ' definition. For any other class both are 0, while the combined fields below are
            ' always copied.
            If (pipePortDef.TerminationClass = 5) Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.ID

            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is split into its size and its units string.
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


#End Region

    ''' <summary>
    ''' Evaluates the assembly outputs, creating or updating DatumPoint1.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' DirectCast throws InvalidCastException if the occurrence is not Equipment, and
            ' the catch passes it on.
            _equipment = DirectCast(Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            'Creating the Outputs when the behavior is not controlled by the User
            If (DatumPoint1.HasBeenDeletedByUser = False) Then
                ' A point the user has deleted is neither recreated nor evaluated. An existing
                ' point is re-evaluated only while the user does not control its behaviour.
                If (DatumPoint1.Output Is Nothing) Then
                    'Creating the Outputs when the behavior is not controlled by the User
                    DatumPoint1.Output = Me.CreateDatumPoint1()
                Else
                    If (Not Me.IsBehaviorControlledByUser(DatumPoint1.Output)) Then _
                        Me.EvaluateDatumPoint1(DatumPoint1.Output)
                End If 'If (DatumPoint1.Output Is Nothing) Then

                ' This is set on every pass, so independent deletion is allowed exactly while
                ' the user controls the point.
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If 'If (DatumPoint1.HasBeenDeletedByUser = False) Then

            ' This runs on every pass, whether or not the datum point exists.
            EvaluateWeightCG(Occurrence)
        Catch ex As System.Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates DatumPoint1 (The Datum point output)
    ''' </summary>
    ''' <return>The created datum point geometric grip.</return>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        ' The origin represents the body's origin.
        ' If the output is dependant on a percentage of some length parameter, then the origin can vary to meet that percentage.

        ' If the datum point is created on a plane (a triangular face for instance), the symbol writer may need to assign a string key to the body, 
        ' since the plane may need to be retreived from the body to create the datumpoint in the evaluate method.

        Dim datumPoint1Origin As New Position(0.0, 0.0, 0.0)
        ' The datum shape is made in the Maintenance aspect along X, apart from the
        ' SimplePhysical bodies.
        Dim datumPoint1 As Ingr.SP3D.Equipment.Middle.GenericShape
        ' The topology of the plane may also need to be considered if creating a datum point on a face with variable number of edges.

        datumPoint1 = Me.CreateDatumShape("DatumPoint1", Ingr.SP3D.Common.Middle.AspectID.Maintenance, AxisDirection.X, datumPoint1Origin, False)

        Dim datumPoint1BusinessObject As Ingr.SP3D.Common.Middle.BusinessObject = datumPoint1
        ' Creation ends with the same evaluation used on later passes, so a new point and a
        ' re-evaluated one get the same position.
        EvaluateDatumPoint1(datumPoint1BusinessObject)

        Return datumPoint1BusinessObject

    End Function

    ''' <summary>
    ''' Evaluates DatumPoint1 (The Datum point output)
    ''' </summary>
    ''' <param name="businessObject">The datumPoint1 geometric grip</param>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        ' CType throws if the object is not a GenericShape. The point stays at the symbol
        ' origin, where Box1 is placed and in whose X = 0 plane the bolts lie. It does not
        ' follow DimRotAngle.
        Dim datumPoint1Shape As Ingr.SP3D.Equipment.Middle.GenericShape = CType(businessObject, Ingr.SP3D.Equipment.Middle.GenericShape)

        ' The origin represents the body's origin.
        ' If the output is dependant on a percentage of some length parameter, then the origin can vary to meet that percentage.

        ' If the datum point is created on a plane (a triangular face for instance), the symbol writer may need to assign a string key to the body, 
        ' since the plane may need to be retreived from the body to create the datumpoint in the evaluate method.

        Dim datumPoint1Origin As New Position(0.0, 0.0, 0.0)
        ' The topology of the plane may also need to be considered if creating a datum point on a face with variable number of edges.

        Me.SetChildPositonRelativeToParent(datumPoint1Shape, datumPoint1Origin)

    End Sub


    ''' <summary>
    ''' Performs the ArcTan operation.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double

        ' The result is in radians, between -π/2 and π/2.
        Return Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
