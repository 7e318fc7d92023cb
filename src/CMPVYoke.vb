' Builds the geometry and connection points of a parametric yoke equipment item from seven
' dimension inputs. ConstructOutputs turns those inputs into named solids in the simple physical
' aspect. EvaluateAssembly creates or updates a datum point and a cable port.
' GetTransformationMatrix turns a translation and three Euler angles into a 4x4 matrix, and every
' shape is drawn as a local profile or primitive and then placed with such a matrix. One group of
' shapes is shifted by a shared LED origin offset and the other sits at the equipment origin. The
' cable port reuses the same offset, so it lines up with the socket ring.
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' Equipment Assembly class contains the simple physical aspect (with outputs) for a yoke.
''' </summary>
''' <remarks>NOTE: This assembly does NOT support insulation. If insulation is required contact product support to request a new part or upgrade for this equipment type.</remarks>
<CacheOption(CacheOptionType.UserInput)>
<VariableOutputs>
<SymbolVersion("1.0.0.0")>
Public Class CMPVYoke
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Inputs"

    ''' <summary>
    ''' Set from Occurrence at the start of each EvaluateAssembly. CreateCablePort1 and
    ''' EvaluateCablePort1 read its Part and Matrix, so they must only run after that assignment.
    ''' </summary>
    Dim _equipment As Equipment

    ''' <summary>
    ''' Input 1 is the catalog part, and the dimension inputs take indices 2 through 8. Every shape
    ''' and the port position in this class are computed from their Value properties.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Half of this is the radius of both bolt cylinders. Those cylinders are guarded by DimThk,
    ''' not by this value.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.009652)>
    Public DimBoltDia As InputDouble

    ''' <summary>
    ''' The two bolt cylinders sit at +DimBoltDist/2 and -DimBoltDist/2 on Y, so the default gives
    ''' plus or minus 0.060325.
    ''' </summary>
    <InputDouble(3, "DimBoltDist", "Bolting Distance", 0.12065)>
    Public DimBoltDist As InputDouble

    ''' <summary>
    ''' Scales the end cylinders, the extruded body lengths and the spread of the plate, walls and
    ''' tabs along Y. A zero or negative value drops Cylinder1, Cylinder2 and all three extruded
    ''' solids.
    ''' </summary>
    <InputDouble(4, "DimL", "LED Length", 0.321818)>
    Public DimL As InputDouble

    ''' <summary>
    ''' Becomes the Y coordinate of the socket ring axis and of the cable port. The socket
    ''' translation subtracts 0.0025 plus half the socket diameter to cancel the offset of its
    ''' revolution axis.
    ''' </summary>
    <InputDouble(5, "DimPortHOffset", "Port Horizontal Offset", 0.046736)>
    Public DimPortHOffset As InputDouble

    ''' <summary>
    ''' Sets the inner diameter of the revolved socket ring, whose outer radius is this half plus
    ''' 0.005. The default 0.02 gives radii 0.01 and 0.015.
    ''' </summary>
    <InputDouble(6, "DimSocketDia", "Port Socket Diameter", 0.02)>
    Public DimSocketDia As InputDouble

    ''' <summary>
    ''' Sets the LED origin shift (-0.45 times this), profile heights, plate, wall and tab
    ''' thicknesses and the socket ring width. A zero or negative value drops every Box and bolt
    ''' cylinder, but the socket ring is still built.
    ''' </summary>
    <InputDouble(7, "DimThk", "LED Thickness", 0.253492)>
    Public DimThk As InputDouble

    ''' <summary>
    ''' Sets the LED origin shift (-0.2 times this), profile Z extents, the end cylinder radii and
    ''' the port height of 0.085 times this.
    ''' </summary>
    <InputDouble(8, "DimW", "LED Width", 0.325882)>
    Public DimW As InputDouble

#End Region

#Region "Outputs"

    ''' <summary>
    ''' Filled by CreateDatumPoint1, which places the shape in the ReferenceGeometry aspect rather
    ''' than in SimplePhysical.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.ReadOnlyProperty)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Holds the CablePort object built by CreateCablePort1 and repositioned by EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WriteableProperty)>
    Public CablePort1 As AssemblyOutput

#End Region

#Region "Aspects"

    ''' <summary>
    ''' Every solid from ConstructOutputs is stored in this aspect's Outputs under a fixed name. A
    ''' name whose guard fails is simply not assigned on that run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

#End Region

    ''' <summary>
    '''  Gets the transformation matrix.
    ''' </summary>
    ''' <param name="translation"> The translation vector.</param>
    ''' <param name="eulerAngles"> The euler angles vector.</param>
    ''' <returns> The transformation matrix based on the translation and euler angles.</returns>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)

        ' Halves each angle and combines the sines and cosines into a quaternion, treating X as
        ' pitch, Y as roll and Z as yaw. The quaternion is then expanded into the rotation rows of
        ' a 4x4 matrix, with the translation in the fourth row. The function has no As clause, so
        ' it returns Object, and callers rely on conversion back to Matrix4X4. Zero angles give
        ' quatW 1 and the other parts 0, which is an identity rotation.
        Dim sinHalfRoll As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosHalfRoll As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinHalfYaw As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosHalfYaw As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinHalfPitch As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosHalfPitch As Double = Math.Cos(eulerAngles.X / 2)

        Dim cosRollCosYaw As Double = cosHalfRoll * cosHalfYaw
        Dim sinRollSinYaw As Double = sinHalfRoll * sinHalfYaw

        ' Worked example for angles (0, 0, pi/2): only the Z half angle is nonzero, and sin and
        ' cos of pi/4 are both about 0.7071. So quatVecX and quatVecY are 0, while quatVecZ and
        ' quatW are about 0.7071.
        Dim quatVecX As Double = sinHalfPitch * cosRollCosYaw - cosHalfPitch * sinRollSinYaw
        Dim quatVecY As Double = cosHalfPitch * sinHalfRoll * cosHalfYaw + sinHalfPitch * cosHalfRoll * sinHalfYaw
        Dim quatVecZ As Double = cosHalfPitch * cosHalfRoll * sinHalfYaw - sinHalfPitch * sinHalfRoll * cosHalfYaw
        Dim quatW As Double = cosHalfPitch * cosRollCosYaw + sinHalfPitch * sinRollSinYaw

        ' Indices 0-2, 4-6 and 8-10 hold the rotation rows, and 3, 7 and 11 are zero. For the pi/2
        ' example the rows come out as (0, 1, 0), (-1, 0, 0) and (0, 0, 1), so local X is sent to
        ' +Y and local Y to -X.
        Dim m = New Matrix4X4()
        'Row1
        m.SetIndexValue(0, quatW * quatW + quatVecX * quatVecX - quatVecY * quatVecY - quatVecZ * quatVecZ)
        ' In the pi/2 example quatVecY is 0, so this is 2 times 0.7071 times 0.7071, which is 1.
        m.SetIndexValue(1, 2 * quatVecX * quatVecY + 2 * quatW * quatVecZ)
        m.SetIndexValue(2, 2 * quatVecX * quatVecZ - 2 * quatW * quatVecY)
        m.SetIndexValue(3, 0)

        'Row2
        m.SetIndexValue(4, 2 * quatVecX * quatVecY - 2 * quatW * quatVecZ)
        m.SetIndexValue(5, quatW * quatW - quatVecX * quatVecX + quatVecY * quatVecY - quatVecZ * quatVecZ)
        m.SetIndexValue(6, 2 * quatVecY * quatVecZ + 2 * quatW * quatVecX)
        m.SetIndexValue(7, 0)

        'Row3
        m.SetIndexValue(8, 2 * quatVecX * quatVecZ + 2 * quatW * quatVecY)
        m.SetIndexValue(9, 2 * quatVecY * quatVecZ - 2 * quatW * quatVecX)
        ' For angles (0, -pi, 0), quatVecY is -1 and quatW is 0, so indices 0 and 10 become -1
        ' while index 5 is 1. X and Z are reversed and Y is kept; the plate, walls and bolts use
        ' this to extrude toward -X.
        m.SetIndexValue(10, quatW * quatW - quatVecX * quatVecX - quatVecY * quatVecY + quatVecZ * quatVecZ)
        m.SetIndexValue(11, 0)

        'Row4
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)
        ' The translation sits in indices 12 to 14 with 1 at index 15, so a zero translation
        ' leaves a pure rotation.
        m.SetIndexValue(15, 1.0)

        Return m

    End Function

    ''' <summary>
    ''' Construct the outputs.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        ' The Catch rethrows with a bare Throw, so a failure in geometry creation reaches the
        ' caller unchanged. Outputs stored before the failure stay assigned.
        Try
            ' Insert your code for output 1(Box11)
            Dim geometryHelper As SymbolGeometryHelper = New SymbolGeometryHelper()

            Dim cp As ControlPoint
            Dim g3d As Geometry3d
            Dim connection As BusinessObject
            Dim linestringPoints As List(Of Position)

            ' These matrices are reassigned for each shape. LEDOriginMatrix and rotateMatrix serve
            ' as the group offsets for the shapes that follow them.
            Dim translateMatrix As New Matrix4X4
            Dim LEDOriginMatrix As New Matrix4X4
            Dim rotateMatrix As New Matrix4X4

            Dim points As Collection(Of Position)

            Dim translationVector As Vector
            Dim eulerAnglesVector As Vector
            ' The LED origin offset is (-0.45 times DimThk, 0, -0.2 times DimW) with no rotation,
            ' about (-0.11407, 0, -0.06518) with the defaults. The end cylinders, extruded solids
            ' and socket ring are all composed with it.
            translationVector = New Vector(-DimThk.Value * 0.45, 0, -DimW.Value * 0.2)
            eulerAnglesVector = New Vector(0, 0, 0)
            LEDOriginMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)

            ' True only for a positive DimL. A zero or negative length skips this cylinder and
            ' leaves Cylinder1 unset.
            If DimL.Value * 0.15 / 2 > 0 Then
                ' Placed at +0.425 times DimL on Y (0.13677 with the default) with a quarter turn
                ' about Z. Cylinder2 mirrors it at -0.425 times DimL, at the two ends of the 0.85
                ' times DimL extrusions.
                translationVector = New Vector(0, DimL.Value * 0.85 / 2, 0)
                eulerAnglesVector = New Vector(0, 0, 1.5707963267948966)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                ' Matrix products do not commute. Each per-shape transform is combined with
                ' LEDOriginMatrix in this same order, and swapping the operands would place the
                ' shape differently.
                translateMatrix = LEDOriginMatrix * translateMatrix
                ' Each shape starts from a freshly constructed active matrix, so no setting left
                ' by an earlier shape carries into the next CreateCylinder call. Placement comes
                ' from the Transform that follows.
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                ' The radius is 0.075 times DimW and the length 0.075 times DimL, about 0.02444
                ' and 0.02414 with the defaults.
                g3d = geometryHelper.CreateCylinder(OccurrenceConnection, DimW.Value * 0.15 / 2, DimL.Value * 0.15 / 2)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("Cylinder1") = g3d
            End If

            If DimL.Value * 0.15 / 2 > 0 Then
                translationVector = New Vector(0, -DimL.Value * 0.85 / 2, 0)
                ' Same as Cylinder1 but with an extra -pi about Y, which reverses X and Z so this
                ' cylinder faces the opposite way from its twin.
                eulerAnglesVector = New Vector(0, -Math.PI, 1.5707963267948966)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = LEDOriginMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                g3d = geometryHelper.CreateCylinder(OccurrenceConnection, DimW.Value * 0.15 / 2, DimL.Value * 0.15 / 2)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("Cylinder2") = g3d
            End If

            ' This guard also reduces to DimL greater than 0.
            If DimL.Value * 0.85 > 0 Then
                ' The quarter turn about Z sends the +X extrusion along +Y, so starting at -0.425
                ' times DimL the 0.85 times DimL solid spans -0.425 to +0.425 times DimL. The X
                ' and Z shifts of 0.2 times DimThk and 0.2 times DimW are shared by all three
                ' extruded solids, so their profiles meet.
                translationVector = New Vector(DimThk.Value * 0.2, -DimL.Value * 0.85 / 2, DimW.Value * 0.2)
                eulerAnglesVector = New Vector(0, 0, 1.5707963267948966)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = LEDOriginMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                ' The profile lies in the local YZ plane (X is 0), with Y scaled by DimThk and Z
                ' by DimW. The last point repeats the first so the line string is closed before
                ' projection.
                points = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                points.Add(New Position(0, 0, -DimW.Value * 0.3125))
                points.Add(New Position(0, DimThk.Value * 0.35, -DimW.Value * 0.375))
                points.Add(New Position(0, DimThk.Value * 0.5, DimW.Value * 0.15))
                points.Add(New Position(0, DimThk.Value * 0.0625, DimW.Value * 0.15))
                points.Add(New Position(0, 0, DimW.Value * 0.0625))
                points.Add(New Position(0, 0, -DimW.Value * 0.3125))
                ' Projection3d sweeps the closed line string along local +X for 0.85 times DimL.
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimL.Value * 0.85, True)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("ExtrudedSolid1") = g3d
            End If

            If DimL.Value * 0.85 > 0 Then
                translationVector = New Vector(DimThk.Value * 0.2, -DimL.Value * 0.85 / 2, DimW.Value * 0.2)
                eulerAnglesVector = New Vector(0, 0, 1.5707963267948966)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = LEDOriginMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                points = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                ' Begins on the edge from (0.0625 times DimThk, 0.15 times DimW) to (0.5 times
                ' DimThk, 0.15 times DimW), which ExtrudedSolid1 also has. The two solids share
                ' that face, and this one reaches out to 0.9375 times DimThk in Y.
                points.Add(New Position(0, DimThk.Value * 0.0625, DimW.Value * 0.15))
                points.Add(New Position(0, DimThk.Value * 0.5, DimW.Value * 0.15))
                points.Add(New Position(0, DimThk.Value * 0.9375, DimW.Value * 0.5))
                points.Add(New Position(0, DimThk.Value * 0.6875, DimW.Value * 0.475))
                points.Add(New Position(0, DimThk.Value * 0.0625, DimW.Value * 0.15))
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimL.Value * 0.85, True)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("ExtrudedSolid2") = g3d
            End If

            ' This guard reduces to DimL greater than 0. The solid is only 0.2 times DimL long and
            ' starts at -0.1 times DimL, so after the quarter turn it spans -0.1 to +0.1 times
            ' DimL.
            If DimL.Value * 0.2 > 0 Then
                translationVector = New Vector(DimThk.Value * 0.2, -DimL.Value * 0.2 / 2, DimW.Value * 0.2)
                eulerAnglesVector = New Vector(0, 0, 1.5707963267948966)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = LEDOriginMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                points = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                points.Add(New Position(0, DimThk.Value * 0.28125, -DimW.Value * 0.495))
                points.Add(New Position(0, DimThk.Value * 0.3125, -DimW.Value * 0.5))
                ' The point (0.35 times DimThk, -0.375 times DimW) is also a vertex of
                ' ExtrudedSolid1, so this narrow fin is attached at that corner.
                points.Add(New Position(0, DimThk.Value * 0.35, -DimW.Value * 0.375))
                points.Add(New Position(0, DimThk.Value * 0.31875, -DimW.Value * 0.37))
                points.Add(New Position(0, DimThk.Value * 0.28125, -DimW.Value * 0.495))
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimL.Value * 0.2, True)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("ExtrudedSolid3") = g3d
            End If

            Dim placeByPoints As Boolean = True
            ' The socket ring has no guard and is always built. The Y term subtracts the 0.0025
            ' plus DimSocketDia/2 offset of the revolution axis, so the ring axis lands at Y equal
            ' to DimPortHOffset. X is 0.15 times DimThk, and Z is 0.285 times DimW, which the LED
            ' origin brings to 0.085 times DimW.
            translationVector = New Vector(DimThk.Value * 0.2 - (DimThk.Value * 0.1 * 0.5), DimPortHOffset.Value - (0.0025 + DimSocketDia.Value * 0.5), 0.085 * DimW.Value + DimW.Value * 0.2)
            ' A quarter turn about Y turns the ring's Z direction into X. The ring's 0.1 times
            ' DimThk width then runs from 0.1 to 0.2 times DimThk before the LED offset, and
            ' EvaluateCablePort1 places the port at 0.1 times DimThk, on one face of the ring.
            eulerAnglesVector = New Vector(0, 1.5707963267948966, 0)
            translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
            translateMatrix = LEDOriginMatrix * translateMatrix
            geometryHelper.SetActiveMatrix(New Matrix4X4())
            points = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
            ' The rectangle is 0.005 tall in Y and 0.1 times DimThk wide in Z, closed by repeating
            ' the first point.
            points.Add(New Position(0, -0.0025, -DimThk.Value * 0.1 / 2))
            points.Add(New Position(0, -0.0025, DimThk.Value * 0.1 / 2))
            points.Add(New Position(0, 0.0025, DimThk.Value * 0.1 / 2))
            points.Add(New Position(0, 0.0025, -DimThk.Value * 0.1 / 2))
            points.Add(New Position(0, -0.0025, -DimThk.Value * 0.1 / 2))
            ' Revolved a full turn about Z through (0, 0.0025 plus DimSocketDia/2, 0). The profile
            ' runs from 0.0025 below to 0.0025 above Y = 0, so its distance from the axis ranges
            ' from DimSocketDia/2 to DimSocketDia/2 plus 0.005, forming a ring.
            g3d = New Revolution3d(New LineString3d(points), New Vector(0, 0, 1), New Position(0, 0.0025 + DimSocketDia.Value * 0.5, 0), 2 * Math.PI, True)

            g3d.Transform(translateMatrix)
            SimplePhysical.Outputs("PortSocket") = g3d

            ' Zero translation and zero angles give an identity matrix. The plate, walls, tabs and
            ' bolts below are therefore placed relative to the equipment origin and not shifted by
            ' LEDOriginMatrix.
            translationVector = New Vector(0, 0, 0)
            eulerAnglesVector = New Vector(0, 0, 0)
            rotateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)

            ' This guard and every guard after it reduces to DimThk greater than 0.
            If DimThk.Value * 0.0625 / 2 > 0 Then
                translationVector = New Vector(0, 0, 0)
                ' The -pi rotation about Y reverses X and Z, so the plate extrudes from X = 0
                ' toward -X.
                eulerAnglesVector = New Vector(0, -Math.PI, 0)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = rotateMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                points = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                ' The plate profile is 0.5 times DimL long in Y and 0.1 times DimW wide in Z,
                ' centred on the origin.
                points.Add(New Position(0, -DimL.Value * 0.5 / 2, -DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, DimL.Value * 0.5 / 2, -DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, DimL.Value * 0.5 / 2, DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, -DimL.Value * 0.5 / 2, DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, -DimL.Value * 0.5 / 2, -DimW.Value * 0.1 / 2, False))
                ' The plate is 0.03125 times DimThk thick, about 0.00792 with the default. The
                ' bolt cylinders use the same length.
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimThk.Value * 0.0625 / 2, True)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("Box11") = g3d
            End If

            If DimThk.Value * 0.25 > 0 Then
                ' The wall is centred at -(0.25 times DimL plus 0.015625 times DimThk). Its half
                ' thickness in Y is also 0.015625 times DimThk, so its inner face meets the plate
                ' end at -0.25 times DimL.
                translationVector = New Vector(0, -DimL.Value * 0.5 / 2 - DimThk.Value * 0.0625 / 4, 0)
                eulerAnglesVector = New Vector(0, -Math.PI, 0)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = rotateMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                points = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                ' The Y half-extent DimThk times 0.0625/2/2 is 0.015625 times DimThk. That makes
                ' the walls 0.03125 times DimThk thick, the same as the plate.
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, DimThk.Value * 0.0625 / 2 / 2, DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.1 / 2, False))
                ' The walls extrude 0.25 times DimThk toward -X, eight times the plate thickness.
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimThk.Value * 0.25, True)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("Box21") = g3d
            End If

            If DimThk.Value * 0.25 > 0 Then
                ' Mirror of Box21 at +(0.25 times DimL plus 0.015625 times DimThk), closing the
                ' other plate end.
                translationVector = New Vector(0, DimL.Value * 0.5 / 2 + DimThk.Value * 0.0625 / 4, 0)
                eulerAnglesVector = New Vector(0, -Math.PI, 0)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = rotateMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                points = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, DimThk.Value * 0.0625 / 2 / 2, DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, DimW.Value * 0.1 / 2, False))
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.1 / 2, False))
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimThk.Value * 0.25, True)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("Box31") = g3d
            End If

            If DimThk.Value * 0.125 > 0 Then
                ' After the quarter turn about Z, the profile's Y half-extent lies along X.
                ' Centred at -0.234375 times DimThk, the tab spans -0.25 to -0.21875 times DimThk,
                ' the far end of the walls. Its Y start of 0.3 times DimL minus 0.0625 times
                ' DimThk, with a 0.125 times DimThk extrusion, centres it on +0.3 times DimL.
                translationVector = New Vector(-DimThk.Value * 0.25 + DimThk.Value * 0.0625 / 4, DimL.Value * 0.6 / 2 - DimThk.Value * 0.0625, 0)
                eulerAnglesVector = New Vector(0, 0, 1.5707963267948966)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = rotateMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                points = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                ' The tab is as thick as the walls but 0.175 times DimW wide in Z, wider than the
                ' 0.1 times DimW plate and walls.
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.175 / 2, False))
                points.Add(New Position(0, DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.175 / 2, False))
                points.Add(New Position(0, DimThk.Value * 0.0625 / 2 / 2, DimW.Value * 0.175 / 2, False))
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, DimW.Value * 0.175 / 2, False))
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.175 / 2, False))
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimThk.Value * 0.125, True)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("Box41") = g3d
            End If

            If DimThk.Value * 0.125 > 0 Then
                ' Mirror tab centred on -0.3 times DimL. The -0.0625 times DimThk term again
                ' offsets the start so the 0.125 times DimThk extrusion is centred.
                translationVector = New Vector(-DimThk.Value * 0.25 + DimThk.Value * 0.0625 / 4, -DimL.Value * 0.6 / 2 - DimThk.Value * 0.0625, 0)
                eulerAnglesVector = New Vector(0, 0, 1.5707963267948966)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = rotateMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                points = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)()
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.175 / 2, False))
                points.Add(New Position(0, DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.175 / 2, False))
                points.Add(New Position(0, DimThk.Value * 0.0625 / 2 / 2, DimW.Value * 0.175 / 2, False))
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, DimW.Value * 0.175 / 2, False))
                points.Add(New Position(0, -DimThk.Value * 0.0625 / 2 / 2, -DimW.Value * 0.175 / 2, False))
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimThk.Value * 0.125, True)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("Box51") = g3d
            End If

            If DimThk.Value * 0.0625 / 2 > 0 Then
                ' The bolt sits at +DimBoltDist/2 on Y with the same -pi flip as the plate, radius
                ' DimBoltDia/2 and length equal to the plate thickness. The defaults give Y
                ' 0.060325 and radius 0.004826.
                translationVector = New Vector(0, DimBoltDist.Value / 2, 0)
                eulerAnglesVector = New Vector(0, -Math.PI, 0)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = rotateMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                g3d = geometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimThk.Value * 0.0625 / 2)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("Cylinder11") = g3d
            End If

            If DimThk.Value * 0.0625 / 2 > 0 Then
                ' Second bolt, mirrored at -DimBoltDist/2.
                translationVector = New Vector(0, -DimBoltDist.Value / 2, 0)
                eulerAnglesVector = New Vector(0, -Math.PI, 0)
                translateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
                translateMatrix = rotateMatrix * translateMatrix
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                g3d = geometryHelper.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimThk.Value * 0.0625 / 2)
                g3d.Transform(translateMatrix)
                SimplePhysical.Outputs("Cylinder21") = g3d
            End If
            translationVector = New Vector(-DimThk.Value * 0.45, 0, -DimW.Value * 0.2)
            eulerAnglesVector = New Vector(0, 0, 0)
            LEDOriginMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)

            translationVector = New Vector(0, 0, 0)
            eulerAnglesVector = New Vector(0, 0, 0)
            rotateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
            translationVector = New Vector(-DimThk.Value * 0.45, 0, -DimW.Value * 0.2)
            eulerAnglesVector = New Vector(0, 0, 0)
            LEDOriginMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)

            translationVector = New Vector(0, 0, 0)
            eulerAnglesVector = New Vector(0, 0, 0)
            rotateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
            translationVector = New Vector(-DimThk.Value * 0.45, 0, -DimW.Value * 0.2)
            eulerAnglesVector = New Vector(0, 0, 0)
            LEDOriginMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)

            translationVector = New Vector(0, 0, 0)
            eulerAnglesVector = New Vector(0, 0, 0)
            rotateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
            translationVector = New Vector(-DimThk.Value * 0.45, 0, -DimW.Value * 0.2)
            eulerAnglesVector = New Vector(0, 0, 0)
            LEDOriginMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)

            translationVector = New Vector(0, 0, 0)
            eulerAnglesVector = New Vector(0, 0, 0)
            rotateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)
            translationVector = New Vector(-DimThk.Value * 0.45, 0, -DimW.Value * 0.2)
            eulerAnglesVector = New Vector(0, 0, 0)
            LEDOriginMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)

            translationVector = New Vector(0, 0, 0)
            eulerAnglesVector = New Vector(0, 0, 0)
            rotateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Evaluate the aspect, when design input for equipment body or Ports are changed.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        ' The cast throws InvalidCastException if the occurrence is not Equipment, and the Catch
        ' rethrows it. The assignment comes first because both port methods read _equipment.
        Try
            'First we set the instance of the equipment from the base occurrence.  Then we evaluate (create or update) the datum points and ports.
            _equipment = CType(Occurrence, Equipment)
            ' Each output follows the same rules. It is skipped if the user deleted it and created
            ' when absent. Otherwise it is re-evaluated only when its behaviour is not
            ' user-controlled, so user-controlled outputs keep their placement when inputs change.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf (Not IsBehaviorControlledByUser(DatumPoint1.Output)) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                'Used this line to make the datum points independently deleteable
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ' On first creation CreateCablePort1 already runs EvaluateCablePort1, so a new port is
            ' positioned immediately.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf (Not IsBehaviorControlledByUser(CablePort1.Output)) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                'Used this line to make the ports independently deleteable
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' Runs on every evaluation, after both outputs, with the occurrence itself as the
            ' argument.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the datum point at the origin of the local coordinate system
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim position1 As Position = New Position(0, 0, 0)

        'Create generic shape datum point using the create datum shape method provided in the equipment assembly class
        Dim DatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.HorizontalLeft, position1, False)
        ' CreateDatumPoint1 hands placement to EvaluateDatumPoint1, so first creation and later
        ' updates share one positioning routine.
        Dim returnObj As BusinessObject = DatumPoint1

        'Apply any additional options or operations on your datum points here
        EvaluateDatumPoint1(returnObj)

        Return returnObj
    End Function

    ''' <summary>
    ''' The cast expects the GenericShape made by CreateDatumPoint1. The position is fixed at (0, 0,
    ''' 0), so every re-evaluation keeps the datum at its parent's origin whatever the inputs.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim genericShape1 As GenericShape = CType(businessObject, GenericShape)

        'Datum points are always created at the normal position of the origin but you can change their relative position to the equipment here
        Dim position1 As Position = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(genericShape1, position1)

    End Sub


    ''' <summary>
    '''  Creates the cable port 1
    ''' </summary>
    ''' <returns>Returns the businessObject.</returns>
    Private Function CreateCablePort1() As BusinessObject
        'Create cable port object
        Dim CablePort1 As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        ' The local CablePort1 shadows the field of the same name, so Me is needed here to reach
        ' the AssemblyOutput.
        CablePort1.PortConstraint.ReferenceGeometry = Me.CablePort1.Output

        Dim businessObject As BusinessObject = CablePort1

        'Apply any additional options or operations on your ports here
        EvaluateCablePort1(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates the cable port 1.
    ''' </summary>
    ''' <param name="businessObject">The business object.</param>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' The cast expects the CablePort made by CreateCablePort1.
        Dim CablePort1 As CablePort = CType(businessObject, CablePort)

        'Ports are always created at the normal position of the origin but you can change their relative position to the equipment here
        CablePort1.PortConstraint.PortPlacementType = PortPlacementType.BasedOnPortParameters

        Dim translationVector As Vector
        Dim eulerAnglesVector As Vector
        Dim rotateMatrix As New Matrix4X4

        ' Rebuilds the (-0.45 times DimThk, 0, -0.2 times DimW) LED origin offset used in
        ' ConstructOutputs, so the port shifts with the socket ring.
        translationVector = New Vector(-DimThk.Value * 0.45, 0, -DimW.Value * 0.2)
        eulerAnglesVector = New Vector(0, 0, 0)
        rotateMatrix = GetTransformationMatrix(translationVector, eulerAnglesVector)


        ' With the LED shift added, Z becomes 0.085 times DimW. With the defaults the local
        ' position is about (-0.08872, 0.046736, 0.02770), on the ring axis at its face nearest
        ' the origin offset.
        Dim position1 As Vector = New Vector(DimThk.Value * 0.1, DimPortHOffset.Value, (0.085 * DimW.Value + DimW.Value * 0.2))
        Dim eulers1 As Vector = New Vector(0, 0, 0)

        ' Neither offset matrix carries rotation, so orientation comes only from
        ' _equipment.Matrix, and the port normal follows the equipment's X axis. The CType is
        ' needed because GetTransformationMatrix returns Object.
        Dim matrix1 As Matrix4X4 = _equipment.Matrix * rotateMatrix * CType(GetTransformationMatrix(position1, eulers1), Matrix4X4)
        CablePort1.Location = matrix1.Origin
        CablePort1.NormalVector = matrix1.XAxis

    End Sub

    ''' <summary>
    '''  Gets the ArcTan function.
    ''' </summary>
    ''' <param name="d">The value one.</param>
    Private Function ArcTan(ByVal d As Double) As Double
        ' Returns radians between -pi/2 and pi/2.
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Evaluates the weight and center of gravity
    ''' </summary>
    ''' <param name="businessObject">The business object.</param>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

    ''' <summary>
    ''' The values are copied once in the constructor, so this object does not track later changes
    ''' to the definition.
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

        Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' Only termination class 5 copies flange projection and seating depth into
            ' FlangeProjection and SeatingDepth, and every other class sets both to 0.
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are copied in every
            ' case.
            Select Case pipePortDef.TerminationClass
                Case 5
                    FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                    SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
                Case Else
                    FlangeProjection = 0
                    SeatingDepth = 0
            End Select

            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is split into its Size and Units parts.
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
