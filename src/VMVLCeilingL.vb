' Builds a parametric ceiling light fitting. Five input dimensions drive cylinders, a dish and
' ruled brackets in the physical aspect, and the assembly also keeps a datum point and a cable
' port. ConstructOutputs creates the geometry, and EvaluateAssembly creates or refreshes the two
' assembly outputs. Every placement goes through GetTransformationMatrix, which turns a
' translation and three Euler angles into a 4x4 matrix, and most shapes are also multiplied by one
' shared base matrix. The cable port routines read _equipment, so EvaluateAssembly must assign it
' before it creates or updates the port.
Imports System.Collections.ObjectModel

Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Declared as having variable outputs; several physical outputs below are added by name only when
''' their guard conditions pass.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class VMVLCeilingL
	Inherits EquipmentAssemblyDefinition
	Implements ICustomWeightCG

	''' <summary>
	''' Set at the start of EvaluateAssembly; CreateCablePort1 and EvaluateCablePort1 read its part
	''' and matrix, so they only work after that assignment.
	''' </summary>
	Dim _equipment As Equipment
	<InputCatalogPart(1)>
	Public InputCatalogPart As InputCatalogPart

	''' <summary>
	''' Each InputDouble carries index, name, description and default value; the worked numbers in
	''' ConstructOutputs use these defaults.
	''' </summary>
	<InputDouble(2, "DimHatDep", "Hat Depth", 0.051562)>
	Public DimHatDep As InputDouble
	<InputDouble(3, "DimHatWid", "Hat Width", 0.300482)>
	Public DimHatWid As InputDouble
	<InputDouble(4, "DimHeadDep", "Head Depth", 0.248158)>
	Public DimHeadDep As InputDouble

	<InputDouble(5, "DimHeadDia", "Head Diameter", 0.27432)>
	Public DimHeadDia As InputDouble
	<InputDouble(6, "DimHousDia", "Housing Diameter", 0.381254)>
	Public DimHousDia As InputDouble


	''' <summary>
	''' Assembly outputs are created and refreshed in EvaluateAssembly, not in ConstructOutputs.
	''' </summary>
	<AssemblyOutput(1, "DatumPoint1")>
	<CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
	Public DatumPoint1 As AssemblyOutput


	<AssemblyOutput(2, "CablePort1")>
	<CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
	Public CablePort1 As AssemblyOutput


	''' <summary>
	''' ConstructOutputs stores every shape in this aspect under a fixed output name.
	''' </summary>
	<Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
	Public SimplePhysical As AspectDefinition

	Public Sub New()
		MyBase.New()

	End Sub

	''' <summary>
	''' Turns Euler angles in radians into a unit quaternion built from half-angles. It then expands
	''' the quaternion into a rotation in entries 0 to 10 and puts the translation in entries 12 to
	''' 14. No return type is declared, so EvaluateCablePort1 casts the result back to Matrix4X4.
	''' Example: angles (0, pi/2, 0) give n = k = about 0.7071 and j = l = 0. Entries 0 to 2 then
	''' become (0, 0, -1), entries 4 to 6 become (0, 1, 0) and entries 8 to 10 become (1, 0, 0).
	''' </summary>
	Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

		Dim sinY As Double = Math.Sin(eulerAngles.Y / 2)
		Dim cosY As Double = Math.Cos(eulerAngles.Y / 2)
		Dim sinZ As Double = Math.Sin(eulerAngles.Z / 2)
		Dim cosZ As Double = Math.Cos(eulerAngles.Z / 2)
		Dim sinX As Double = Math.Sin(eulerAngles.X / 2)
		Dim cosX As Double = Math.Cos(eulerAngles.X / 2)
		Dim cosYcosZ As Double = cosY * cosZ
		Dim sinYsinZ As Double = sinY * sinZ

		' j, k and l form the vector part and n the scalar part. Each sine and cosine pair has
		' unit length, so n*n + j*j + k*k + l*l is 1 and the matrix stays a pure rotation with no
		' scaling.
		Dim j As Double = sinX * cosYcosZ - cosX * sinYsinZ

		Dim k As Double = cosX * sinY * cosZ + sinX * cosY * sinZ

		Dim l As Double = cosX * cosY * sinZ - sinX * sinY * cosZ

		Dim n As Double = cosX * cosYcosZ + sinX * sinYsinZ

		Dim matrix = New Matrix4X4
		' Each group of four entries holds one rotated axis followed by 0; swapping the
		' off-diagonal signs would transpose the rotation and reverse its direction.
		matrix.SetIndexValue(0, n * n + j * j - k * k - l * l)
		matrix.SetIndexValue(1, 2 * j * k + 2 * n * l)
		matrix.SetIndexValue(2, 2 * j * l - 2 * n * k)
		matrix.SetIndexValue(3, 0)

		matrix.SetIndexValue(4, 2 * j * k - 2 * n * l)
		matrix.SetIndexValue(5, n * n - j * j + k * k - l * l)
		matrix.SetIndexValue(6, 2 * k * l + 2 * n * j)
		matrix.SetIndexValue(7, 0)

		matrix.SetIndexValue(8, 2 * j * l + 2 * n * k)
		matrix.SetIndexValue(9, 2 * k * l - 2 * n * j)
		matrix.SetIndexValue(10, n * n - j * j - k * k + l * l)
		matrix.SetIndexValue(11, 0)

		' The translation does not depend on the angles; zero angles give n = 1 and j = k = l = 0,
		' so the result is then a pure translation.
		matrix.SetIndexValue(12, translation.X)
		matrix.SetIndexValue(13, translation.Y)
		matrix.SetIndexValue(14, translation.Z)
		matrix.SetIndexValue(15, 1)
		Return matrix
	End Function

	''' <summary>
	''' Builds every shape of the physical aspect from the current inputs. Each block computes a
	''' local placement and usually multiplies it by the shared base matrix. It then creates the
	''' primitive against a newly constructed active matrix and places it with an explicit Transform
	''' call. Any exception is rethrown as is.
	''' </summary>
	Protected Overrides Sub ConstructOutputs()
		Try
			Dim geomHelper As SymbolGeometryHelper = New SymbolGeometryHelper()
			Dim localTransform1 = New Matrix4X4()
			Dim rotationTranslationMatrix = New Matrix4X4()
			' Shared base placement: a shift of -DimHatDep along Z (-0.051562 by default) and a
			' -10 degree turn about Z. Every part except Mount1 and Mount2 is multiplied by it.
			Dim translation = New Vector(0, 0, -DimHatDep.Value)
			Dim eulerAngles = New Vector(0, 0, -10*Math.PI/180)
			rotationTranslationMatrix = GetTransformationMatrix(translation, eulerAngles)

			' The hat and its lower ring are built only when DimHatDep is positive. The lower ring
			' uses 0.98 of the head radius, 0.1344168 against 0.13716 by default. Both use the (0,
			' pi/2, 0) turn traced in GetTransformationMatrix.
			If DimHatDep.Value > 0 Then

				translation = New Vector(0, 0, DimHatDep.Value)
				eulerAngles = New Vector(0, Math.PI / 2, 0)
				localTransform1 = GetTransformationMatrix(translation, eulerAngles)
				localTransform1 = rotationTranslationMatrix * localTransform1
				geomHelper.SetActiveMatrix(New Matrix4X4())
				Dim geometry As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value/2, DimHatDep.Value)
				geometry.Transform(localTransform1)
				SimplePhysical.Outputs("Hat") = geometry
			End If
			If DimHatDep.Value > 0 Then

				translation = New Vector(0, 0, 0)
				eulerAngles = New Vector(0, Math.PI / 2, 0)
				localTransform1 = GetTransformationMatrix(translation, eulerAngles)
				localTransform1 = rotationTranslationMatrix * localTransform1
				geomHelper.SetActiveMatrix(New Matrix4X4())
				Dim geometry As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, (DimHeadDia.Value * 0.98) / 2, DimHatDep.Value)
				geometry.Transform(localTransform1)
				SimplePhysical.Outputs("HatLower") = geometry
			End If
'---------------------------------------------------------------

			Dim closedCS As Boolean = True ' profile in CS
			' First lower hinge bracket, on the +Y side at 0.98 of the head radius and at Z =
			' -DimHatDep/4 before the base matrix, turned by angles (pi, 0, pi/2).
			translation = New Vector(0 , (DimHeadDia.Value / 2) * 0.98, -DimHatDep.Value / 4)
			eulerAngles = New Vector(Math.PI, 0, Math.PI / 2)
			localTransform1 = GetTransformationMatrix(translation, eulerAngles)
			localTransform1 = rotationTranslationMatrix * localTransform1
			geomHelper.SetActiveMatrix(New Matrix4X4())
			Dim profileCoordCS As Collection(Of Position) = New Collection(Of Position)()
			' Start profile is a closed rectangle 0.03175 by 0.00635, with five points where the
			' last repeats the first. Its third coordinate is (DimHatWid - DimHeadDia)/2 plus 2
			' percent of the head radius; with defaults that is 0.013081 + 0.0027432 = 0.0158242.
			profileCoordCS.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))
			profileCoordCS.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))
			profileCoordCS.Add(New Position(-0.015875, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))
			profileCoordCS.Add(New Position(0.015875, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))
			profileCoordCS.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))

			' End profile has the same width but spans plus and minus a quarter of DimHatDep
			' (0.0128905 by default) at a third coordinate of 0, so the ruled shape changes size
			' between the two profiles.
			Dim profileCoordCE As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCE.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE.Add(New Position(-0.015875, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE.Add(New Position(0.015875, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
			' Both line strings hold five points in matching corner order, so corresponding
			' corners of the start and end profiles line up.
			Dim geometryP As Geometry3d = New Ruled3d(New LineString3d(profileCoordCS), New LineString3d(profileCoordCE), closedCS)
			' The fixed matrix has exactly one 1 in each of its first three rows and no
			' translation, so it only permutes the profile's axes before being combined with the
			' placement.
			geometryP.Transform(localTransform1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("HingeLower1") = geometryP
'----------------------------------------------------------------------------

			Dim closedCS1 As Boolean = True ' profile in CS
			' Mirror of the first lower hinge on the -Y side, with the Z angle negated.
			translation = New Vector(0, (-DimHeadDia.Value /2) * 0.98, -DimHatDep.Value / 4)
			eulerAngles = New Vector(Math.PI, 0, -Math.PI / 2)
			localTransform1 = GetTransformationMatrix(translation, eulerAngles)
			localTransform1 = rotationTranslationMatrix * localTransform1
			geomHelper.SetActiveMatrix(New Matrix4X4())
			Dim profileCoordCS1 As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCS1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))
			profileCoordCS1.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))
			profileCoordCS1.Add(New Position(-0.015875, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))
			profileCoordCS1.Add(New Position(0.015875, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))
			profileCoordCS1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .02))

			Dim profileCoordCE1 As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCE1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE1.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE1.Add(New Position(-0.015875, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE1.Add(New Position(0.015875, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE1.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
			Dim geometryP1 As Geometry3d = New Ruled3d(New LineString3d(profileCoordCS1), New LineString3d(profileCoordCE1), closedCS1)
			geometryP1.Transform(localTransform1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("HingeLower2") = geometryP1
'------------------------------------------------------------------

			Dim closedCS2 As Boolean = True ' profile in CS
			' Upper hinges sit at Z = +DimHatDep/4 and at 0.99 of the head radius, with an X angle
			' of 0 instead of pi. Their start offset uses 1 percent of the head radius, giving
			' 0.013081 + 0.0013716 = 0.0144526 with defaults.
			translation = New Vector(0, (DimHeadDia.Value / 2) * 0.99, DimHatDep.Value / 4)
			eulerAngles = New Vector(0, 0, Math.PI / 2)
			localTransform1 = GetTransformationMatrix(translation, eulerAngles)
			localTransform1 = rotationTranslationMatrix * localTransform1
			geomHelper.SetActiveMatrix(New Matrix4X4())
			Dim profileCoordCS2 As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCS2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS2.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS2.Add(New Position(-0.015875, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS2.Add(New Position(0.015875, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))

			Dim profileCoordCE2 As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCE2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE2.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE2.Add(New Position(-0.015875, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE2.Add(New Position(0.015875, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE2.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
			Dim geometryP2 As Geometry3d = New Ruled3d(New LineString3d(profileCoordCS2), New LineString3d(profileCoordCE2), closedCS2)
			geometryP2.Transform(localTransform1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("HingeUpper1") = geometryP2
'----------------------------------------------------------------------------

			Dim closedCS3 As Boolean = True ' profile in CS
			' Mirror of the first upper hinge on the -Y side.
			translation = New Vector(0, (-DimHeadDia.Value / 2) * 0.99, DimHatDep.Value / 4)
			eulerAngles = New Vector(0, 0, -Math.PI / 2)
			localTransform1 = GetTransformationMatrix(translation, eulerAngles)
			localTransform1 = rotationTranslationMatrix * localTransform1
			geomHelper.SetActiveMatrix(New Matrix4X4())
			Dim profileCoordCS3 As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCS3.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS3.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS3.Add(New Position(-0.015875, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS3.Add(New Position(0.015875, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS3.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))

			Dim profileCoordCE3 As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCE3.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE3.Add(New Position(-0.015875, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE3.Add(New Position(-0.015875, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE3.Add(New Position(0.015875, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE3.Add(New Position(0.015875, -(DimHatDep.Value / 2) / 2, 0))
			Dim geometryP3 As Geometry3d = New Ruled3d(New LineString3d(profileCoordCS3), New LineString3d(profileCoordCE3), closedCS3)
			geometryP3.Transform(localTransform1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("HingeUpper2") = geometryP3

			' Housing length is DimHeadDep minus 8/3 of DimHatDep (2 + 1/6 + 1/2). With defaults
			' that is 0.248158 - 0.1374987 = 0.1106593. The housing is built only while this
			' length stays positive.
			If DimHeadDep.Value - (DimHatDep.Value * 2 + DimHatDep.Value / 6 + DimHatDep.Value / 2) > 0 Then

				translation = New Vector(0, 0, -DimHatDep.Value)
				eulerAngles = New Vector(0, Math.PI / 2, 0)
				localTransform1 = GetTransformationMatrix(translation, eulerAngles)
				localTransform1 = rotationTranslationMatrix * localTransform1
				geomHelper.SetActiveMatrix(New Matrix4X4())
				Dim geometry As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, DimHousDia.Value / 2, DimHeadDep.Value - (DimHatDep.Value * 2 + DimHatDep.Value / 6 + DimHatDep.Value / 2))
				geometry.Transform(localTransform1)
				SimplePhysical.Outputs("Housing") = geometry
			End If
			Dim doubleCone As Boolean = True
			' The LED dish has no guard and is always created; it is placed at Z = -(DimHeadDep -
			' 1.5*DimHatDep) before the base matrix, which is -0.170815 by default.
			translation = New Vector(0, 0, -(DimHeadDep.Value - DimHatDep.Value * 1.5))
			eulerAngles = New Vector(0, Math.PI / 2, 0)
			localTransform1 = GetTransformationMatrix(translation, eulerAngles)
			localTransform1 = rotationTranslationMatrix * localTransform1
			geomHelper.SetActiveMatrix(New Matrix4X4())

			' Dish radius is 0.4 of the head diameter (0.109728 by default); its other two sizes
			' are half the hat depth, so they follow DimHatDep directly.
			Dim geometry2 As Geometry3d = geomHelper.CreateEllipticalDish(OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value / 2, DimHatDep.Value / 2)
			geometry2.Transform(localTransform1)

			SimplePhysical.Outputs("LED") = geometry2
			' DimHatDep / 6 > 0 holds exactly when DimHatDep > 0. The radius is 0.45 of the head
			' diameter (0.123444) and the length is a sixth of the hat depth (0.0085937).
			If DimHatDep.Value / 6 > 0 Then

				' The offset is the housing's offset minus the housing length: -(0.051562 +
				' 0.1106593) = -0.1622213 with defaults. This expression is not guarded by the
				' housing test above.
				translation = New Vector(0, 0, -(DimHatDep.Value + (DimHeadDep.Value - DimHatDep.Value * 2 - DimHatDep.Value / 6 - DimHatDep.Value / 2)))
				eulerAngles = New Vector(0, Math.PI / 2, 0)
				localTransform1 = GetTransformationMatrix(translation, eulerAngles)
				localTransform1 = rotationTranslationMatrix * localTransform1
				geomHelper.SetActiveMatrix(New Matrix4X4())
				Dim geometry As Geometry3d = geomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.9 / 2, DimHatDep.Value / 6)
				geometry.Transform(localTransform1)
				SimplePhysical.Outputs("Lumenaire1") = geometry
			End If
'----------------------------------------------------------------------------

			Dim closedCS4 As Boolean = True ' profile in CS
			' The mounts use only their own local transform and skip the shared base matrix, so
			' they get neither the -DimHatDep shift nor the -10 degree turn. Mount1 sits at +X at
			' 0.99 of the head radius with angles (pi, 0, 0).
			translation = New Vector((DimHeadDia.Value / 2) * 0.99, 0, -DimHatDep.Value / 4)
			eulerAngles = New Vector(Math.PI, 0, 0)
			localTransform1 = GetTransformationMatrix(translation, eulerAngles)

			geomHelper.SetActiveMatrix(New Matrix4X4())
			Dim profileCoordCS4 As Collection(Of Position) = New Collection(Of Position)()
			' Mount profiles are 0.0254 across instead of 0.03175, with the same 0.00635 height
			' and the 1 percent offset.
			profileCoordCS4.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS4.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS4.Add(New Position(-0.0127, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS4.Add(New Position(0.0127, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS4.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))

			Dim profileCoordCE4 As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCE4.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE4.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE4.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE4.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE4.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))
			Dim geometryP4 As Geometry3d = New Ruled3d(New LineString3d(profileCoordCS4), New LineString3d(profileCoordCE4), closedCS4)
			geometryP4.Transform(localTransform1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("Mount1") = geometryP4
'----------------------------------------------------------------------------

			Dim closedCS5 As Boolean = True ' profile in CS
			' Mirror of Mount1 at -X, with an extra pi turn about Z.
			translation = New Vector(-(DimHeadDia.Value / 2) * 0.99, 0, -DimHatDep.Value / 4)
			eulerAngles = New Vector(Math.PI, 0, Math.PI)
			localTransform1 = GetTransformationMatrix(translation, eulerAngles)

			geomHelper.SetActiveMatrix(New Matrix4X4())
			Dim profileCoordCS5 As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCS5.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS5.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS5.Add(New Position(-0.0127, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS5.Add(New Position(0.0127, 0.00635 - (DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))
			profileCoordCS5.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * .01))

			Dim profileCoordCE5 As Collection(Of Position) = New Collection(Of Position)()
			profileCoordCE5.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE5.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0))
			profileCoordCE5.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE5.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0))
			profileCoordCE5.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0))
			Dim geometryP5 As Geometry3d = New Ruled3d(New LineString3d(profileCoordCS5), New LineString3d(profileCoordCE5), closedCS5)
			geometryP5.Transform(localTransform1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("Mount2") = geometryP5
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Each assembly output is handled the same way. Nothing happens if the user deleted it, and it
	''' is created if it is absent. Otherwise it is re-evaluated only while the user does not
	''' control its behavior. CanDeleteIndependently then follows that user control. Weight and CG
	''' evaluation runs last.
	''' </summary>
	Public Overrides Sub EvaluateAssembly()
		Try
			' Must run first, because the cable port create and evaluate routines read _equipment.
			_equipment = Occurrence
			If Not DatumPoint1.HasBeenDeletedByUser Then
				If DatumPoint1.Output Is Nothing Then
					DatumPoint1.Output = CreateDatumPoint1()
				Else
					If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then EvaluateDatumPoint1(DatumPoint1.Output)
				End If
				DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
			End If
			If Not CablePort1.HasBeenDeletedByUser Then
				If CablePort1.Output Is Nothing Then
					CablePort1.Output = CreateCablePort1()
				Else
					If Not IsBehaviorControlledByUser(CablePort1.Output) Then EvaluateCablePort1(CablePort1.Output)
				End If
				CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
			End If
			EvaluateWeightCG(Occurrence)


		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Creates cable port 1 for the equipment's part number, then places it through
	''' EvaluateCablePort1, so a new port and a refreshed port get the same location and normal.
	''' </summary>
	Private Function CreateCablePort1() As BusinessObject
		Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
		port.PortConstraint.ReferenceGeometry = CablePort1.Output

		Dim businessObject As BusinessObject	= port
		EvaluateCablePort1(businessObject)
		Return businessObject
	End Function

	Private Sub EvaluateCablePort1(businessObject As BusinessObject)
		Dim port As CablePort = businessObject
		port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
		Dim translation = New Vector(0, 0, 0)
		Dim eulerAngles = New Vector(0, Math.PI / 2, 0)
		' The equipment matrix is multiplied by a (0, pi/2, 0) turn with no translation, so the
		' port lies at the equipment origin. By the trace in GetTransformationMatrix, the local
		' entries 0 to 2 of that turn are (0, 0, -1), and the normal is read from the combined X
		' axis.
		Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
		port.Location = matrix.Origin
		port.NormalVector = matrix.XAxis
	End Sub
	''' <summary>
	''' Creates the datum shape at the local origin, then applies the same EvaluateDatumPoint1 step
	''' that later updates reuse.
	''' </summary>
	Private Function CreateDatumPoint1() As BusinessObject
		Dim shapePosition As Position = New Position(0, 0, 0)
		Dim point As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), shapePosition, False)
		Dim businessObject As BusinessObject = point
		EvaluateDatumPoint1(businessObject)
		Return businessObject
	End Function

	''' <summary>
	''' Resets the point to (0, 0, 0) relative to the equipment on each evaluation, so it follows
	''' the equipment unless the user controls its behavior.
	''' </summary>
	Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
		Dim point As GenericShape = businessObject
		Dim shapePosition As Position = New Position(0, 0, 0)
		SetChildPositonRelativeToParent(point, shapePosition)
	End Sub

	''' <summary>
	''' Math.Atan takes a single ratio, so the result lies strictly between -pi/2 and pi/2 and
	''' cannot tell opposite quadrants apart; a ratio of 1 gives pi/4 whether it came from 1/1 or
	''' -1/-1.
	''' </summary>
	Private Function ArcTan(d As Double) As Double
		'Returns the angle in radian corresponding to y/x
		Dim x As Double = Math.Atan(d)
		Return x
	End Function

	''' <summary>
	''' Flattens a PipePortDef into plain fields copied once in the constructor; later changes to
	''' the definition do not reach these fields.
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

		Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
			EndPractice = pipePortDef.EndPractice
			EndPreparation = pipePortDef.EndPreparation
			EndStandard = pipePortDef.EndStandard
			FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
			FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
			FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
			FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
			' Flange projection and seating depth are kept only for termination class 5. Every
			' other class records 0 for both, while the combined fields nearby still copy the raw
			' values.
			If (pipePortDef.TerminationClass = 5) Then
				FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
				SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
			Else
				FlangeProjection = 0
				SeatingDepth = 0
			End If
			' CInt narrows the flow direction to Integer before it widens into the Long field.
			FlowDirection = CInt(pipePortDef.FlowDirection)
			ID = pipePortDef.Id
			LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
			LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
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
	''' Called last by EvaluateAssembly with the occurrence, as ICustomWeightCG requires.
	''' </summary>
	Public Sub EvaluateWeightCG(businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

	End Sub
End Class
