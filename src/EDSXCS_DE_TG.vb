' Builds the parametric 3D symbol for a piece of equipment: a rectangular enclosure with a cover,
' two insulators and four hexagon nuts, plus optional LED cylinders, a hub, two mounting plates
' and two bolt holes, along with a datum point and one cable port. ConstructOutputs reads the ten
' dimension inputs. It draws each part as a profile or cylinder at the local origin, places it
' with a matrix from GetTransformationMatrix, and stores it by name in the SimplePhysical aspect.
' EvaluateAssembly first sets the shared _equipment field and then creates or refreshes the datum
' point and cable port, whose helpers read that field. The cable port is placed at the same local
' point as the hub.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

Imports System.Collections.ObjectModel

<Ingr.SP3D.Common.Middle.CacheOption(CType(4, Ingr.SP3D.Common.Middle.CacheOptionType))> _
<Ingr.SP3D.Common.Middle.VariableOutputs()> _
<Ingr.SP3D.Common.Middle.Services.SymbolVersionAttribute("1.0.0.0")> _
Public Class EDSXCS_DE_TG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

    'Variables to store the reference to the equipment which are required 
    'in EvaluateAssembly method which is called whenever the equipment is evaluated
    Private _equipment As Equipment

	''' <summary>
	''' Input index 1 is the catalog part, and the dimension inputs follow at indices 2 to 11; these
	''' indices fix their order in the symbol definition.
	''' </summary>
	<InputCatalogPartAttribute(1)>
    Public InputCatalogPart As InputCatalogPart

	''' <summary>
	''' The last attribute argument is each dimension's default value, and the worked numbers in
	''' this class use these defaults. For example, B = 0.129286 is the enclosure extent along local
	''' Z and C = 0.182626 its extent along Y.
	''' </summary>
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(2, "DimB", "B", 0.129286)> Public DimB As Ingr.SP3D.Common.Middle.InputDouble
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(3, "DimBHDia", "Bolt Hole Diameter", 0.008636)> Public DimBHDia As Ingr.SP3D.Common.Middle.InputDouble
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(4, "DimBHGap1", "Bolt Hole Gap 1", 0.066802)> Public DimBHGap1 As Ingr.SP3D.Common.Middle.InputDouble
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(5, "DimBHGap2", "Bolt Hole Gap 2", 0.149352)> Public DimBHGap2 As Ingr.SP3D.Common.Middle.InputDouble
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(6, "DimC", "C", 0.182626)> Public DimC As Ingr.SP3D.Common.Middle.InputDouble
	''' <summary>
	''' D sets how far the LED cylinders reach, measured from x = -D; the LEDs exist only when D
	''' exceeds G + 0.03, which holds by default (0.187452 &gt; 0.107724).
	''' </summary>
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(7, "DimD", "D", 0.187452)> Public DimD As Ingr.SP3D.Common.Middle.InputDouble
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(8, "DimE", "E", 0.020574)> Public DimE As Ingr.SP3D.Common.Middle.InputDouble
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(9, "DimF", "F", 0.01905)> Public DimF As Ingr.SP3D.Common.Middle.InputDouble
	''' <summary>
	''' G is the extrusion depth of the enclosure body, and the cover, insulators, nuts and LEDs are
	''' all offset from x = -G.
	''' </summary>
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(10, "DimG", "G", 0.077724)> Public DimG As Ingr.SP3D.Common.Middle.InputDouble
	''' <summary>
	''' H is both the bolt hole length and the mounting plate thickness, so a zero H suppresses both
	''' bolt holes and both plates together.
	''' </summary>
	<Ingr.SP3D.Common.Middle.InputDoubleAttribute(11, "DimH", "H", 0.011938)> Public DimH As Ingr.SP3D.Common.Middle.InputDouble


	''' <summary>
	''' Datum point output, created and re-evaluated in EvaluateAssembly rather than in
	''' ConstructOutputs.
	''' </summary>
	<AssemblyOutputAttribute(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Cable port output; EvaluateAssembly creates it through CreateCablePort1 and keeps it at the
    ''' hub position via EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutputAttribute(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs stores every solid in this aspect's Outputs under a fixed name such as
    ''' Enclosure1 or Nut3.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", Ingr.SP3D.Common.Middle.AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

	''' <summary>
	''' Empty constructor; all state lives in the attributed fields and in _equipment.
	''' </summary>
	Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns a 4x4 transformation matrix
    ''' using the right-handed coordinate system based on the input translation
    ''' and right-handed x-y-z euler angles (in radians).
    ''' </summary>
    ''' <param name="translation">The amount of translation in the x-y-z axes.</param>
    ''' <param name="eulerAngles">The angles, in radians, to rotate about the x-y-z axes.</param>
    ''' <returns>Matrix4X4 object representing the transformation matrix.</returns>
    Private Function GetTransformationMatrix(ByVal translation As Vector,
                                             ByVal eulerAngles As Vector)

        ' Builds a unit quaternion from half angles, with X as the h angle, Y as o and Z as a,
        ' then expands it into the rotation part of the matrix. The function declares no return
        ' type, so callers receive Object, and EvaluateCablePort1 casts the result back with
        ' DirectCast.
        Dim so2 As Double = Math.Sin(eulerAngles.Y / 2)
        Dim co2 As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sa2 As Double = Math.Sin(eulerAngles.Z / 2)
        Dim ca2 As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sh2 As Double = Math.Sin(eulerAngles.X / 2)
        Dim ch2 As Double = Math.Cos(eulerAngles.X / 2)

        Dim c2 As Double = co2 * ca2
        Dim sosa As Double = so2 * sa2
        ' x, y, z and w are the quaternion components. For example, Euler (0, 0, π) gives sa2 = 1,
        ' ca2 = 0 and so2 = sh2 = 0, hence x = y = 0, z = 1, w = 0.
        Dim x As Double = sh2 * c2 - ch2 * sosa
        Dim y As Double = ch2 * so2 * ca2 + sh2 * co2 * sa2
        Dim z As Double = ch2 * co2 * sa2 - sh2 * so2 * ca2
        Dim w As Double = ch2 * c2 + sh2 * sosa

        Dim otmx As New Matrix4X4()

        ' Indices 0-2 hold the image of the local X axis, 4-6 that of Y and 8-10 that of Z. For
        ' the (0, 0, π) case this yields X to (-1, 0, 0), Y to (0, -1, 0) and Z to (0, 0, 1), a
        ' half turn about Z.
        otmx.SetIndexValue(0, w * w + x * x - y * y - z * z)
        otmx.SetIndexValue(1, 2 * x * y + 2 * w * z)
        otmx.SetIndexValue(2, 2 * x * z - 2 * w * y)
        ' The fourth entry of each axis column is zero and index 15 is 1, so the matrix is affine
        ' with no projective part.
        otmx.SetIndexValue(3, 0)
        otmx.SetIndexValue(4, 2 * x * y - 2 * w * z)
        otmx.SetIndexValue(5, w * w - x * x + y * y - z * z)
        otmx.SetIndexValue(6, 2 * y * z + 2 * w * x)
        otmx.SetIndexValue(7, 0)
        otmx.SetIndexValue(8, 2 * x * z + 2 * w * y)
        otmx.SetIndexValue(9, 2 * y * z - 2 * w * x)
        otmx.SetIndexValue(10, w * w - x * x - y * y + z * z)
        otmx.SetIndexValue(11, 0)
        ' Translation occupies indices 12-14 unrotated, so the rotation turns a shape about its
        ' own local origin and the translation then places that origin.
        otmx.SetIndexValue(12, translation.X)
        otmx.SetIndexValue(13, translation.Y)
        otmx.SetIndexValue(14, translation.Z)
        otmx.SetIndexValue(15, 1.0)

        Return otmx

    End Function

    ''' <summary>
    ''' Each part follows the same steps: choose a local origin and Euler angles, get the matrix,
    ''' and compose it with oLocal_Matrix. The part is then built at the local origin, transformed,
    ''' and stored in SimplePhysical.Outputs. Profiles are drawn in the local YZ plane and extruded
    ''' along +X before the transform moves them.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try

            Dim oSymbolGeomHelper As SymbolGeometryHelper
            oSymbolGeomHelper = New SymbolGeometryHelper

            Dim geomOrigin As Vector
            Dim geomEulerAngles As Vector

            Dim oNew_Local_Matrix As New Matrix4X4()
            Dim oLocal_Matrix As New Matrix4X4()

            geomOrigin = New Vector(0, 0, 0)
            geomEulerAngles = New Vector(0, 0, 0)
            ' Zero translation and zero angles give w = 1 and x = y = z = 0, so oLocal_Matrix is
            ' the identity. Each oLocal_Matrix * oNew_Local_Matrix product below therefore leaves
            ' the part matrix unchanged while giving one place to shift or turn every part
            ' together.
            oLocal_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)

			' Bolt Hole1
			If DimH.Value > 0.0 Then

				' The bolt holes sit at opposite corners of the bolt pattern: (Gap1/2, Gap2/2)
				' here and the negated pair for hole 2. With defaults that is y = 0.033401, z =
				' 0.074676, inside MountPlate1 (y 0 to 0.042037, z 0.064643 to 0.085217).
				geomOrigin = New Vector(0.0, +DimBHGap1.Value / 2, +DimBHGap2.Value / 2)
				geomEulerAngles = New Vector(0, 0, Math.PI)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				' The active matrix is reset to a new Matrix4X4 before every primitive, so the
				' cylinder is placed by the Transform call that follows rather than by a matrix
				' left over from an earlier part.
				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
				' Radius is half of DimBHDia and length is DimH, so each hole is as long as the
				' mounting plate is thick.
				Dim oBoltHole As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)
				oBoltHole.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("BoltHole1") = oBoltHole

			End If

			' Bolt Hole2
			If DimH.Value > 0.0 Then

				geomOrigin = New Vector(0.0, -DimBHGap1.Value / 2, -DimBHGap2.Value / 2)
				geomEulerAngles = New Vector(0, 0, Math.PI)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
				Dim oBoltHole As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)
				oBoltHole.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("BoltHole2") = oBoltHole

			End If

            ' Enclosure1
			If DimG.Value > 0.0 Then

                ' Enclosure body: the C by B rectangle is extruded by G along +X and then given a
                ' half turn about Z, so it occupies x from 0 to -G. Because the profile is
                ' symmetric, the Y flip does not move it (default 0.182626 by 0.129286 by
                ' 0.077724).
                geomOrigin = New Vector(0,
								0,
								0)
                geomEulerAngles = New Vector(0,
									0,
									Math.PI)
                oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
                oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

				Dim oPositions1 As New Collection(Of Position)
				oPositions1.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
				oPositions1.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
				oPositions1.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
				oPositions1.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
				' The first corner is repeated at the end to close the rectangle before it is
				' projected.
				oPositions1.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))

				Dim oGeometry1 As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPositions1),
														  New Vector(1, 0, 0),
														  DimG.Value,
														  True)

				oGeometry1.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("Enclosure1") = oGeometry1

			End If

			' The cover is built with no condition. It is a 0.01 thick copy of the enclosure
			' rectangle placed at x = -G and given a half turn about Z, so it spans x from -G to
			' -G - 0.01.
			Dim oExtrudedSolid1 As Ingr.SP3D.Common.Middle.Geometry3d

			geomOrigin = New Vector(-DimG.Value, 0, 0)
			geomEulerAngles = New Vector(0, 0, Math.PI)
			oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
			oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

			oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

			Dim oPositions11 As New Collection(Of Position)
			oPositions11.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
			oPositions11.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
			oPositions11.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
			oPositions11.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
			oPositions11.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))

			oExtrudedSolid1 = New Projection3d(New LineString3d(oPositions11),
												  New Vector(1, 0, 0),
												  0.01,
												True)

			oExtrudedSolid1.Transform(oNew_Local_Matrix)
			SimplePhysical.Outputs("EnclosureCover1") = oExtrudedSolid1
			'Insulator 1
			If DimC.Value * 0.4 > 0 Then
				' Both insulators start on the cover face at x = -G - 0.01 and y = ±0.45C. The π/2
				' turn about Z maps local X to +Y and local Y to -X. This one therefore runs along
				' +Y for 0.4C (by default from y = -0.08218 to -0.00913), with its 0.02 profile
				' height rising toward -X. The test DimC * 0.4 > 0 holds only when C is positive.
				geomOrigin = New Vector(-DimG.Value - 0.01, -(DimC.Value * 0.45), 0)
				geomEulerAngles = New Vector(0, 0, Math.PI / 2)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

				Dim oPositions1 As New Collection(Of Position)
				' Trapezoid profile, 0.7B wide at its base on the cover and narrowing to 0.5B at
				' height 0.02, closed by repeating the first point.
				oPositions1.Add(New Position(0,
											 0,
											 -DimB.Value * 0.35))
				oPositions1.Add(New Position(0,
											 0.02,
											 -DimB.Value * 0.25))
				oPositions1.Add(New Position(0,
											 0.02,
											 DimB.Value * 0.25))
				oPositions1.Add(New Position(0,
											 0,
											 DimB.Value * 0.35))
				oPositions1.Add(New Position(0,
											 0,
											 -DimB.Value * 0.35))

				Dim oGeometry1 As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPositions1),
														  New Vector(1, 0, 0),
														  DimC.Value * 0.4,
														  True)
				oGeometry1.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("ExtrudedSolid3") = oGeometry1
			End If
			'Insulator 2
			If DimC.Value * 0.4 > 0 Then
				geomOrigin = New Vector(-DimG.Value - 0.01, DimC.Value * 0.45, 0)
				' Euler (0, π, π/2) gives x = -0.7071, y = 0.7071 and z = w = 0, which maps X to
				' -Y, Y to -X and Z to -Z. This insulator therefore runs from y = +0.45C toward
				' the centre, mirroring Insulator 1, with its profile still rising toward -X.
				geomEulerAngles = New Vector(0, Math.PI, Math.PI / 2)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

				Dim oPositions1 As New Collection(Of Position)
				oPositions1.Add(New Position(0,
											 0,
											 -DimB.Value * 0.35))
				oPositions1.Add(New Position(0,
											 0.02,
											 -DimB.Value * 0.25))
				oPositions1.Add(New Position(0,
											 0.02,
											 DimB.Value * 0.25))
				oPositions1.Add(New Position(0,
											 0,
											 DimB.Value * 0.35))
				oPositions1.Add(New Position(0,
											 0,
											 -DimB.Value * 0.35))

				Dim oGeometry1 As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPositions1),
														  New Vector(1, 0, 0),
														  DimC.Value * 0.4,
														  True)
				oGeometry1.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("ExtrudedSolid4") = oGeometry1
			End If

			' Hub1
			If DimE.Value > 0.0 Then

				' The hub sits on the enclosure top face at z = B/2 + E (default 0.085217) and x =
				' -F. The π/2 turn about Y maps local X to -Z and local Z to +X. The radius DimF *
				' 2 / 2 equals F and the length is E.
				geomOrigin = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
				geomEulerAngles = New Vector(0, Math.PI / 2, 0)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
				Dim oHub As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimF.Value * 2 / 2, DimE.Value)
				oHub.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("Hub1") = oHub

			End If

			' LED1
			If DimD.Value - (DimG.Value + 0.03) > 0.0 Then

				' LED cylinders have a fixed radius of 0.0125. Their length D - (G + 0.03) is the
				' distance between x = -D and x = -(G + 0.03); the latter is the cover face at -G
				' - 0.01 plus the 0.02 insulator height, giving 0.079728 by default. LED1 and LED2
				' sit at y = ±0.25C, z = +0.13B with no rotation.
				geomOrigin = New Vector(-DimD.Value, DimC.Value * 0.25, DimB.Value * 0.13)
				geomEulerAngles = New Vector(0, 0, 0)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
				Dim oLED As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, 0.0125, DimD.Value - (DimG.Value + 0.03))
				oLED.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("LED1") = oLED

			End If

			' LED2
			If DimD.Value - (DimG.Value + 0.03) > 0.0 Then

				geomOrigin = New Vector(-DimD.Value, -DimC.Value * 0.25, DimB.Value * 0.13)
				geomEulerAngles = New Vector(0, 0, 0)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
				Dim oLED As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, 0.0125, DimD.Value - (DimG.Value + 0.03))
				oLED.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("LED2") = oLED

			End If

			' LED3
			If (DimD.Value - (DimG.Value + 0.03)) / 2 > 0.0 Then

				' LED3 and LED4 start at x = -(G + 0.03) and z = -0.13B, given a half turn about
				' Z, with half the LED1 length (default 0.039864). Their test divides by 2, which
				' does not change its sign, so all four LEDs appear or vanish together.
				geomOrigin = New Vector(-(DimG.Value + 0.03), -DimC.Value * 0.25, -DimB.Value * 0.13)
				geomEulerAngles = New Vector(0, 0, Math.PI)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
				Dim LED As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, 0.0125, (DimD.Value - (DimG.Value + 0.03)) / 2)
				LED.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("LED3") = LED

			End If

			' LED4
			If (DimD.Value - (DimG.Value + 0.03)) / 2 > 0.0 Then

				geomOrigin = New Vector(-(DimG.Value + 0.03), DimC.Value * 0.25, -DimB.Value * 0.13)
				geomEulerAngles = New Vector(0, 0, Math.PI)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
				Dim LED As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, 0.0125, (DimD.Value - (DimG.Value + 0.03)) / 2)
				LED.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("LED4") = LED

			End If

            ' MountPlate1
			If DimH.Value > 0.0 Then

				' The Y offset reduces to (BHDia + Gap1/2)/2, half the plate width, and the half
				' turn only mirrors the symmetric profile. The plate thus spans y from 0 to BHDia
				' + Gap1/2 (default 0.042037). A Z centre of (E + B)/2 with height E puts it
				' between z = B/2 and B/2 + E, on top of the enclosure.
				geomOrigin = New Vector(0.0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2 + DimBHGap1.Value / 2 + DimBHDia.Value, (DimE.Value + DimB.Value) / 2)
				geomEulerAngles = New Vector(0, 0, Math.PI)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

				Dim oPositions1 As New Collection(Of Position)
				oPositions1.Add(New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False))
				oPositions1.Add(New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False))
				oPositions1.Add(New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, DimE.Value / 2, False))
				oPositions1.Add(New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, DimE.Value / 2, False))
				oPositions1.Add(New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False))

				Dim oGeometry1 As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPositions1),
														  New Vector(1, 0, 0),
														  DimH.Value,
														  True)

				oGeometry1.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("MountPlate1") = oGeometry1
			End If

			' MountPlate2
			If DimH.Value > 0.0 Then

				' The second plate is 2·BHDia wide, centred on y = -Gap1/2 and spanning z from
				' -B/2 - E to -B/2 below the enclosure, so it surrounds bolt hole 2 at (-Gap1/2,
				' -Gap2/2).
				geomOrigin = New Vector(0.0, -DimBHGap1.Value / 2, -DimB.Value / 2 - DimE.Value / 2)
				geomEulerAngles = New Vector(0, 0, Math.PI)
				oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
				oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

				Dim oPositions1 As New Collection(Of Position)
				oPositions1.Add(New Position(0, -(DimBHDia.Value * 2) / 2, -DimE.Value / 2, False))
				oPositions1.Add(New Position(0, DimBHDia.Value * 2 / 2, -DimE.Value / 2, False))
				oPositions1.Add(New Position(0, DimBHDia.Value * 2 / 2, DimE.Value / 2, False))
				oPositions1.Add(New Position(0, -(DimBHDia.Value * 2) / 2, DimE.Value / 2, False))
				oPositions1.Add(New Position(0, -(DimBHDia.Value * 2) / 2, -DimE.Value / 2, False))

				Dim oGeometry1 As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPositions1),
														  New Vector(1, 0, 0),
														  DimH.Value,
														  True)

				oGeometry1.Transform(oNew_Local_Matrix)
				SimplePhysical.Outputs("MountPlate2") = oGeometry1
			End If

			' Nut1
            geomOrigin = New Vector(-(DimG.Value + 0.01), (DimC.Value * 0.45), (DimB.Value * 0.42))
            ' Nuts are built with no condition at the four corners y = ±0.45C, z = ±0.42B (default
            ' ±0.08218, ±0.05430) on the cover face x = -(G + 0.01). The half turn about Z sends
            ' their 0.005 extrusion toward -X, away from the enclosure.
            geomEulerAngles = New Vector(0, 0, Math.PI)
            oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
            oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

			oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

			' Regular hexagon with circumradius 0.006: vertices at z = ±0.006 on the axis and at y
			' = ±sin 60° · 0.006 ≈ ±0.005196, z = ±0.003, closed by repeating the first vertex.
			Dim oPositions As New Collection(Of Position)
			oPositions.Add(New Position(0,
										0,
										-0.006))

			oPositions.Add(New Position(0,
										-Math.Sin(60 * Math.PI / 180) * (0.006),
										-0.003))


			oPositions.Add(New Position(0,
										-Math.Sin(60 * Math.PI / 180) * (0.006),
										0.003))

			oPositions.Add(New Position(0,
										0,
										0.006))


			oPositions.Add(New Position(0,
										Math.Sin(60 * Math.PI / 180) * (0.006),
										0.003))

			oPositions.Add(New Position(0,
										Math.Sin(60 * Math.PI / 180) * (0.006),
										-0.003))


			oPositions.Add(New Position(0,
										0,
										-0.006))
			' Extruded 0.005 along local X before the transform places it.
			Dim Nut1 As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPositions),
													  New Vector(1, 0, 0),
													  0.005,
													  True)

			Nut1.Transform(oNew_Local_Matrix)
			SimplePhysical.Outputs("Nut1") = Nut1

			' Nut2
			geomOrigin = New Vector(-(DimG.Value + 0.01), -(DimC.Value * 0.45), (DimB.Value * 0.42))
			' Nut2 mirrors Nut1 in y, and Nut3 and Nut4 below repeat the same hexagon with z
			' negated.
			geomEulerAngles = New Vector(0, 0, Math.PI)
			oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
			oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

			oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

			Dim oPositions3 As New Collection(Of Position)
			oPositions3.Add(New Position(0,
										0,
										-0.006))

			oPositions3.Add(New Position(0,
										-Math.Sin(60 * Math.PI / 180) * (0.006),
										-0.003))


			oPositions3.Add(New Position(0,
										-Math.Sin(60 * Math.PI / 180) * (0.006),
										0.003))

			oPositions3.Add(New Position(0,
										0,
										0.006))


			oPositions3.Add(New Position(0,
										Math.Sin(60 * Math.PI / 180) * (0.006),
										0.003))

			oPositions3.Add(New Position(0,
										Math.Sin(60 * Math.PI / 180) * (0.006),
										-0.003))


			oPositions3.Add(New Position(0,
										0,
										-0.006))
			Dim Nut2 As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPositions3),
													  New Vector(1, 0, 0),
													  0.005,
													  True)

			Nut2.Transform(oNew_Local_Matrix)
			SimplePhysical.Outputs("Nut2") = Nut2

			' Nut3
			geomOrigin = New Vector(-(DimG.Value + 0.01), (DimC.Value * 0.45), -(DimB.Value * 0.42))
			geomEulerAngles = New Vector(0, 0, Math.PI)
			oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
			oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

			oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

			Dim oPositions4 As New Collection(Of Position)
			oPositions4.Add(New Position(0,
										0,
										-0.006))

			oPositions4.Add(New Position(0,
										-Math.Sin(60 * Math.PI / 180) * (0.006),
										-0.003))


			oPositions4.Add(New Position(0,
										-Math.Sin(60 * Math.PI / 180) * (0.006),
										0.003))

			oPositions4.Add(New Position(0,
										0,
										0.006))


			oPositions4.Add(New Position(0,
										Math.Sin(60 * Math.PI / 180) * (0.006),
										0.003))

			oPositions4.Add(New Position(0,
										Math.Sin(60 * Math.PI / 180) * (0.006),
										-0.003))


			oPositions4.Add(New Position(0,
										0,
										-0.006))
			Dim Nut3 As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPositions4),
													  New Vector(1, 0, 0),
													  0.005,
													  True)

			Nut3.Transform(oNew_Local_Matrix)
			SimplePhysical.Outputs("Nut3") = Nut3

			' Nut4
			geomOrigin = New Vector(-(DimG.Value + 0.01), -(DimC.Value * 0.45), -(DimB.Value * 0.42))
			geomEulerAngles = New Vector(0, 0, Math.PI)
			oNew_Local_Matrix = GetTransformationMatrix(geomOrigin, geomEulerAngles)
			oNew_Local_Matrix = oLocal_Matrix * oNew_Local_Matrix

			oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)

			Dim oPositions5 As New Collection(Of Position)
			oPositions5.Add(New Position(0,
										0,
										-0.006))

			oPositions5.Add(New Position(0,
										-Math.Sin(60 * Math.PI / 180) * (0.006),
										-0.003))


			oPositions5.Add(New Position(0,
										-Math.Sin(60 * Math.PI / 180) * (0.006),
										0.003))

			oPositions5.Add(New Position(0,
										0,
										0.006))


			oPositions5.Add(New Position(0,
										Math.Sin(60 * Math.PI / 180) * (0.006),
										0.003))

			oPositions5.Add(New Position(0,
										Math.Sin(60 * Math.PI / 180) * (0.006),
										-0.003))


			oPositions5.Add(New Position(0,
										0,
										-0.006))
			Dim Nut4 As Ingr.SP3D.Common.Middle.Geometry3d = New Projection3d(New LineString3d(oPositions5),
													  New Vector(1, 0, 0),
													  0.005,
													  True)

			Nut4.Transform(oNew_Local_Matrix)
			SimplePhysical.Outputs("Nut4") = Nut4

        Catch ex As Exception
            ' Throw without an argument rethrows the original exception with its stack trace
            ' intact, so failures reach the caller unchanged.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Each assembly output is handled the same way. Nothing is done once the user has deleted it,
    ''' and a missing output is created. An existing output is re-evaluated only while the user has
    ''' not taken control of its behaviour. Independent deletion is allowed exactly when the user
    ''' controls it, and weight and CG are evaluated last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must come first because both port helpers read _equipment. DirectCast throws
            ' InvalidCastException if the occurrence is not Equipment.
            _equipment = DirectCast(Occurrence, Equipment)

            'The code to handle deletion and redrawal of outputs if the inputs to the symbol change or
            'if a user deletes an output is mentioned in the help documentation in the topic "Outputs And Support"

            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            'DatumPoint1 - Connection from AssemblyOutputAttribute
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    ' Each Create method also runs the matching Evaluate method, so a new output
                    ' is placed the same way as a refreshed one.
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
						EvaluateDatumPoint1(DatumPoint1.Output)
					End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            'CablePort1 - Connection from AssemblyOutputAttribute
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            '''''''''''''''''''''''''''''''''''''''''''''''''''''
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Constructs a cable port from the equipment's part number, with index 1 and attached to
    ''' _equipment, then positions it through EvaluateCablePort1, so _equipment must already be set.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort

        cablePort = New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber,
            1,
            _equipment,
            False)

        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim output As BusinessObject = cablePort
        EvaluateCablePort1(output)
        Return output
    End Function

	Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
		Dim vector1 As Vector
		Dim vector2 As Vector
		Dim matrix1 As Matrix4X4
		Dim port1 As Ingr.SP3D.Equipment.Middle.CablePort

		port1 = DirectCast(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)
		' The placement type is set from a numeric enum value on every evaluation, before the
		' location and normal are written.
		port1.PortConstraint.PortPlacementType = CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
		' Same local point as Hub1: (-F, 0, B/2 + E), which is (-0.01905, 0, 0.085217) by default.
		vector1 = New Vector(-DimF.Value, 0.0, DimB.Value / 2 + DimE.Value)
		' Euler Y = -π/2 gives y = -0.7071 and w = 0.7071, so local X maps to +Z. The product with
		' the equipment matrix then carries this local frame into the equipment's placement.
		vector2 = New Vector(0, -Math.PI / 2, 0.0)
		matrix1 = _equipment.Matrix * DirectCast(GetTransformationMatrix(vector1, vector2), Matrix4X4)
		' Origin and XAxis of the composed matrix give the port's position and its normal, so the
		' normal follows local +Z through the hub.
		port1.Location = matrix1.Origin
		port1.NormalVector = matrix1.XAxis
	End Sub

    ''' <summary>
    ''' Creates the datum shape at the local origin, then runs EvaluateDatumPoint1 so creation and
    ''' refresh share the same placement.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim location1 As Position
        Dim shape1 As GenericShape

        location1 = New Position(0.0, 0.0, 0.0)
        shape1 = CreateDatumShape("DatumPoint1", CType(256, Ingr.SP3D.Common.Middle.AspectID), CType(0, Ingr.SP3D.Equipment.Middle.Services.AxisDirection), location1, False)

        Dim datumObject As BusinessObject = shape1
        EvaluateDatumPoint1(datumObject)
        Return datumObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim location1 As Position
        Dim shape1 As GenericShape

        shape1 = DirectCast(businessObject, GenericShape)
        location1 = New Position(0.0, 0.0, 0.0)
        ' The position relative to the parent is set again on every evaluation, so the datum is
        ' placed at the parent's origin each time the assembly is evaluated.
        SetChildPositonRelativeToParent(shape1, location1) 
    End Sub

    ''' <summary>
    ''' Returns the arctangent of d in radians, in the range -π/2 to π/2, via Math.Atan.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        ArcTan = Math.Atan(d)
    End Function

#Region "CustomWeightCG Interface Function(s)"
#Region "ICustomWeightCG Interface Function(s)"
    ''' <summary>
    ''' Evaluate the Weight and CG for the Equipment Assembly.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

        ' The calculation of Weight and CG are being completely handled through the equiment symbol definition
        ' The catalog abstract command is selected as "Custom Weight and CG Catalog Command" at the catalog level.
        ' The ICustomWeightCG interface and hence this method is being used to set any custom calculations associated with
        ' Weight and CG of the equipment symbol. 

    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Flat snapshot of a PipePortDef's values, copied once in the constructor, so later changes to
    ''' that definition do not reach these fields.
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
        ''' Copies each property of the definition. The only values chosen rather than copied are
        ''' FlangeProjection and SeatingDepth, which depend on TerminationClass; NPD is split into
        ''' its size and unit string.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            If (pipePortDef.TerminationClass = 5) Then

                ' If flanged termination, then populate the Flange Projection (EndCap, Face to Flange center length)
                ' & Seating Depth properties of the port. These two properties directly map to EndCap & Face2FlngCntr end preparation 
                ' properties of a flange (Eg: Welding neck flange) under piping environment 
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                ' If not a flanged termination, then set Flange Projection (EndCap, Face to Flange center length) 
                ' & Seating Depth properties of the port to zero.
                FlangeProjection = 0.0
                SeatingDepth = 0.0
            End If

            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD keeps only the size number; the units are stored separately in NPDUnitType.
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
