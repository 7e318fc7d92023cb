' Builds a parametric equipment symbol from three dimensions. ConstructOutputs draws a main body,
' several thin plates and a tapered cover into the Physical aspect. Each shape is a rectangle
' extruded or ruled into a solid, then placed by a matrix from GetTransformationMatrix.
' EvaluateAssembly separately keeps one datum point output at the origin: it creates the point on
' the first run and repositions it only while the user does not control it, then calls the weight
' and center-of-gravity hook. PipingPort is a nested holder that copies values from a pipe port
' definition.
Imports CollectionAlias = System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Symbols
Imports Ingr.SP3D.ReferenceData.Middle.Services
Imports Ingr.SP3D.Common.Middle.Aspects
Imports Ingr.SP3D.Common.Middle.Symbols
Imports REFDATA = Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Common.Middle.Geometry


''' <summary>
''' The outputs are not cached and vary from run to run, so the set of Physical outputs can change
''' between evaluations: each box below is written only when its guard dimension is positive.
''' </summary>
<CacheOption(CacheOptionType.NonCached), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class XTT
	Inherits EquipmentAssemblyDefinition
	Implements ICustomWeightCG

#Region "InputCatalogParts"
	''' <summary>
	''' The three dimension inputs below continue the numbering at indices 2 to 4, after this
	''' catalog part.
	''' </summary>
	<InputCatalogPart(1)>
	Public InputCatalogPart As InputCatalogPart
#End Region

#Region "Variables"
	''' <summary>
	''' Whatever its label says, the code uses DimTfD as the extent along X: the main body is
	''' extruded 0.95 × DimTfD, and most plate thicknesses are 0.025 × DimTfD.
	''' </summary>
	<InputDouble(2, "DimTfD", "Transformer Height", 0.231902)>
	Public DimTfD As InputDouble

	''' <summary>
	''' DimTfH sets sizes along Z. The main body profile is 0.8 × DimTfH tall. It also scales the
	''' extrusion lengths of Box4, Box6, Box8 and Box9 (0.1 ×) and of Box10 and Box11 (0.2 ×).
	''' </summary>
	<InputDouble(3, "DimTfH", "Transformer Width", 0.339852)>
	Public DimTfH As InputDouble

	''' <summary>
	''' DimTfW sets sizes along Y. The main body is 0.8 × DimTfW wide, Box2 and Box3 sit at ±0.45 ×
	''' DimTfW, and the cover is 0.85 × DimTfW at its wide end.
	''' </summary>
	<InputDouble(4, "DimTfW", "Transformer Depth", 0.333502)>
	Public DimTfW As InputDouble
#End Region

#Region "Outputs"
	''' <summary>
	''' EvaluateAssembly creates and maintains this output, not ConstructOutputs; the attribute
	''' marks the IJUADATUMSHAPE custom properties as included.
	''' </summary>
	<AssemblyOutput(1, "DatumPoint1")>
	<CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Include)>
	Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
#End Region

#Region "Aspects"
	''' <summary>
	''' Every box and the cover solid built in ConstructOutputs is stored in this aspect under its
	''' own key.
	''' </summary>
	<Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
	Public SimplePhysical As AspectDefinition

#End Region

	''' <summary>
	''' Turns Euler angles in radians (about X, Y and Z) into a unit quaternion using half-angle
	''' sines and cosines, then expands it into the rotation entries. The translation goes into
	''' entries 12 to 14, with 1 in entry 15. Zero angles give Qw = 1 and Qx = Qy = Qz = 0, which
	''' makes the rotation part the identity.
	''' </summary>
	Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)

		Dim sy As Double = System.Math.Sin(eulerAngles.Y / 2)
		Dim cy As Double = System.Math.Cos(eulerAngles.Y / 2)
		Dim sz As Double = System.Math.Sin(eulerAngles.Z / 2)
		Dim cz As Double = System.Math.Cos(eulerAngles.Z / 2)
		Dim sx As Double = System.Math.Sin(eulerAngles.X / 2)
		Dim cx As Double = System.Math.Cos(eulerAngles.X / 2)
		Dim cycz As Double = cy * cz
		Dim sysz As Double = sy * sz
		' These are the quaternion components of the combined rotation. For angles (0, π, 0): sy =
		' 1, cy ≈ 0, sz = 0 and cx = 1, so Qy = 1 and Qx = Qz = Qw = 0.
		Dim Qx As Double = sx * cycz - cx * sysz
		Dim Qy As Double = cx * sy * cz + sx * cy * sz
		Dim Qz As Double = cx * cy * sz - sx * sy * cz
		Dim Qw As Double = cx * cycz + sx * sysz
		Dim rotationMatrix As New Matrix4X4
		' Entries 0, 5 and 10 form the diagonal. In the (0, π, 0) case they come out as −1, 1 and
		' −1, and every other rotation entry is 0, so X and Z are flipped while Y is kept.
		rotationMatrix.SetIndexValue(0, Qw * Qw + Qx * Qx - Qy * Qy - Qz * Qz)
		rotationMatrix.SetIndexValue(1, 2 * Qx * Qy + 2 * Qw * Qz)
		rotationMatrix.SetIndexValue(2, 2 * Qx * Qz - 2 * Qw * Qy)
		' Entries 3, 7 and 11 stay 0 and entry 15 is 1, so the result is rotation plus translation
		' with no projective part.
		rotationMatrix.SetIndexValue(3, 0)
		rotationMatrix.SetIndexValue(4, 2 * Qx * Qy - 2 * Qw * Qz)
		rotationMatrix.SetIndexValue(5, Qw * Qw - Qx * Qx + Qy * Qy - Qz * Qz)
		rotationMatrix.SetIndexValue(6, 2 * Qy * Qz + 2 * Qw * Qx)
		rotationMatrix.SetIndexValue(7, 0)
		rotationMatrix.SetIndexValue(8, 2 * Qx * Qz + 2 * Qw * Qy)
		rotationMatrix.SetIndexValue(9, 2 * Qy * Qz - 2 * Qw * Qx)
		rotationMatrix.SetIndexValue(10, Qw * Qw - Qx * Qx - Qy * Qy + Qz * Qz)
		rotationMatrix.SetIndexValue(11, 0)
		' The translation sits in the last group of four, so entries 0–2, 4–6 and 8–10 hold the
		' images of the X, Y and Z axes.
		rotationMatrix.SetIndexValue(12, translation.X)
		rotationMatrix.SetIndexValue(13, translation.Y)
		rotationMatrix.SetIndexValue(14, translation.Z)
		rotationMatrix.SetIndexValue(15, 1)

		Return (rotationMatrix)
	End Function

	' ----------------------------
	' Method:ConstructOutputs
	' ----------------------------
	Protected Overrides Sub ConstructOutputs()
		' Every box is a closed five-point rectangle drawn in the local YZ plane (X = 0). It is
		' extruded along +X by a chosen length, then moved and turned by its own matrix.
		Try
			Dim shapeHelper As SymbolGeometryHelper = New SymbolGeometryHelper()
			Dim boxCenter As Vector
			Dim boxRotation As Vector
			Dim aMatrix As Matrix4X4 = New Matrix4X4
			Dim aMatrix2 As Matrix4X4 = New Matrix4X4
			Dim collection As CollectionAlias
			Dim aGeom3D As Geometry3d
			boxCenter = New Vector(0.0, 0.0, 0.0)
			boxRotation = New Vector(0.0, 0.0, 0.0)
			' With zero angles and zero translation, aMatrix2 is the identity, so each later
			' aMatrix2 * aMatrix product keeps aMatrix's placement unchanged.
			aMatrix2 = GetTransformationMatrix(boxCenter, boxRotation)

			' DimTfD * 0.95 > 0 holds exactly when DimTfD > 0, so a zero or negative value skips
			' Box1. Every later guard likewise tests only the dimension that sets that box's
			' extrusion length.
			If DimTfD.Value * 0.95 > 0 Then
				' outer box
				boxCenter = New Vector(0.0, 0.0, 0.0)
				' This is a half turn about Y. The diagonal becomes (−1, 1, −1), so the +X
				' extrusion is sent to −X, while the rectangle keeps its shape because it is
				' symmetric in Z.
				boxRotation = New Vector(0.0, System.Math.PI, 0.0)
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix

				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				' The main body profile is 0.8 × DimTfW by 0.8 × DimTfH, centered on the origin.
				' With the defaults it spans ±0.1334 in Y and ±0.1359 in Z.
				collection.Add(New Position(0, -(DimTfW.Value * 0.8) / 2, -(DimTfH.Value * 0.8) / 2, False)) 'bottom first point
				collection.Add(New Position(0, DimTfW.Value * 0.8 / 2, -(DimTfH.Value * 0.8) / 2, False)) 'bottom second point
				collection.Add(New Position(0, DimTfW.Value * 0.8 / 2, DimTfH.Value * 0.8 / 2, False)) 'bottom third point
				collection.Add(New Position(0, -(DimTfW.Value * 0.8) / 2, DimTfH.Value * 0.8 / 2, False)) 'bottom forth point
				' Repeating the first point closes the line string into a rectangle; every profile
				' below does the same.
				collection.Add(New Position(0, -(DimTfW.Value * 0.8) / 2, -(DimTfH.Value * 0.8) / 2, False)) 'bottom first point

				' The extrusion length is 0.95 × DimTfD, which is 0.2203 with the default, so
				' after the half turn the body spans X from 0 to about −0.2203.
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfD.Value * 0.95, True)
				' Transform changes the geometry itself before it is stored; the same variable is
				' then reused for every later output.
				aGeom3D.Transform(aMatrix)

				SimplePhysical.Outputs("Box1") = aGeom3D
			End If
			If DimTfH.Value * 0.2 > 0 Then
				' Box10 is centered halfway along the body depth in X. In Y it sits just outside
				' the body's +Y face, at 0.4 × DimTfW + 0.0125 × DimTfD (0.1334 + 0.0029 = 0.1363
				' with the defaults). In Z it sits at 0.3 × DimTfH.
				boxCenter = New Vector(-DimTfD.Value * 0.5, (DimTfD.Value * 0.025) / 2 + (DimTfW.Value * 0.8) / 2, DimTfH.Value * 0.3)
				' A −π/2 turn about Y gives Qy = −0.7071 and Qw = 0.7071. Entries 2 and 8 become 1
				' and −1 and entries 0 and 10 become 0, so the X extrusion direction is swung onto
				' the Z axis.
				boxRotation = New Vector(0.0, -(System.Math.PI / 2), 0.0)
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				' The profile is 0.025 × DimTfD by 0.1 × DimTfD. After the turn, the extrusion of
				' 0.2 × DimTfH (0.068 with the defaults) runs vertically.
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, -(DimTfD.Value * 0.1) / 2, False)) 'bottom first point
				collection.Add(New Position(0, (DimTfD.Value * 0.025) / 2, -(DimTfD.Value * 0.1) / 2, False)) 'bottom second point
				collection.Add(New Position(0, (DimTfD.Value * 0.025) / 2, ((DimTfD.Value * 0.1) / 2), False)) 'bottom third point
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, ((DimTfD.Value * 0.1) / 2), False)) 'bottom forth point
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, -(DimTfD.Value * 0.1) / 2, False)) 'bottom first point
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfH.Value * 0.2, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box10") = aGeom3D
			End If
			If DimTfH.Value * 0.2 > 0 Then
				' Box11 mirrors Box10 in Y: it uses the same profile, rotation and length, with
				' the Y offset negated.
				boxCenter = New Vector(-DimTfD.Value * 0.5, -((DimTfD.Value * 0.025) / 2 + (DimTfW.Value * 0.8) / 2), DimTfH.Value * 0.3)
				boxRotation = New Vector(0.0, -(System.Math.PI / 2), 0.0)
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, -(DimTfD.Value * 0.1) / 2, False)) 'bottom first point
				collection.Add(New Position(0, (DimTfD.Value * 0.025) / 2, -(DimTfD.Value * 0.1) / 2, False)) 'bottom second point
				collection.Add(New Position(0, (DimTfD.Value * 0.025) / 2, ((DimTfD.Value * 0.1) / 2), False)) 'bottom third point
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, ((DimTfD.Value * 0.1) / 2), False)) 'bottom forth point
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, -(DimTfD.Value * 0.1) / 2, False)) 'bottom first point
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfH.Value * 0.2, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box11") = aGeom3D
			End If
			If DimTfD.Value * 0.025 > 0 Then
				' The Y center is DimTfW / 2 − 0.05 × DimTfW = 0.45 × DimTfW, so the 0.1 × DimTfW
				' wide profile spans 0.4 to 0.5 × DimTfW, starting at Box1's +Y face.
				boxCenter = New Vector(0.0, -(DimTfW.Value * 0.1) / 2 + DimTfW.Value / 2, 0.0)
				boxRotation = New Vector(0.0, System.Math.PI, 0.0)
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				collection.Add(New Position(0, -(DimTfW.Value * 0.1) / 2, -(DimTfH.Value * 0.8) / 2, False)) 'top first point
				collection.Add(New Position(0, (DimTfW.Value * 0.1) / 2, -(DimTfH.Value * 0.8) / 2, False)) 'top second point
				collection.Add(New Position(0, (DimTfW.Value * 0.1) / 2, ((DimTfH.Value * 0.8) / 2), False)) 'top third point
				collection.Add(New Position(0, -(DimTfW.Value * 0.1) / 2, ((DimTfH.Value * 0.8) / 2), False)) 'top fourth point
				collection.Add(New Position(0, -(DimTfW.Value * 0.1) / 2, -(DimTfH.Value * 0.8) / 2, False)) 'top first point
				' This is a thin plate 0.025 × DimTfD thick (0.0058 with the defaults), turned by
				' the same half turn about Y as Box1.
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfD.Value * 0.025, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box2") = aGeom3D
			End If
			If DimTfD.Value * 0.025 > 0 Then
				' Box3 mirrors Box2 with its Y center at −0.45 × DimTfW, so it covers −0.5 to −0.4
				' × DimTfW.
				boxCenter = New Vector(0.0, (DimTfW.Value * 0.1) / 2 - DimTfW.Value / 2, 0.0)
				boxRotation = New Vector(0.0, System.Math.PI, 0.0)
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				collection.Add(New Position(0, -(DimTfW.Value * 0.1) / 2, -(DimTfH.Value * 0.8) / 2, False)) 'top first point
				collection.Add(New Position(0, (DimTfW.Value * 0.1) / 2, -(DimTfH.Value * 0.8) / 2, False)) 'top second point
				collection.Add(New Position(0, (DimTfW.Value * 0.1) / 2, ((DimTfH.Value * 0.8) / 2), False)) 'top third point
				collection.Add(New Position(0, -(DimTfW.Value * 0.1) / 2, ((DimTfH.Value * 0.8) / 2), False)) 'top fourth point
				collection.Add(New Position(0, -(DimTfW.Value * 0.1) / 2, -(DimTfH.Value * 0.8) / 2, False)) 'top first point
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfD.Value * 0.025, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box3") = aGeom3D
			End If
			If DimTfH.Value * 0.1 > 0 Then
				' Box4 is centered at half the depth in X. In Y it sits just inside the +Y side,
				' at 0.4 × DimTfW − 0.0125 × DimTfD. In Z it sits at −0.4 × DimTfH, the level of
				' Box1's lower face.
				boxCenter = New Vector(-DimTfD.Value / 2, -(DimTfD.Value * 0.025) / 2 + (DimTfW.Value * 0.8) / 2, -(DimTfH.Value * 0.8) / 2)
				' A +π/2 turn about Y is the reverse of the Box10 turn: entry 2 becomes −1, so the
				' 0.1 × DimTfH extrusion runs along Z in the opposite direction.
				boxRotation = New Vector(0.0, (System.Math.PI / 2), 0.0)
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				' The profile spans the full DimTfD along its second local axis and 0.025 × DimTfD
				' along its first.
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, -DimTfD.Value / 2, False)) 'left first point
				collection.Add(New Position(0, (DimTfD.Value * 0.025) / 2, -DimTfD.Value / 2, False)) 'left second point
				collection.Add(New Position(0, (DimTfD.Value * 0.025) / 2, DimTfD.Value / 2, False)) 'left third point
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, DimTfD.Value / 2, False)) 'left forth point
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, -DimTfD.Value / 2, False)) 'top first point
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfH.Value * 0.1, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box4") = aGeom3D
			End If
			' The guard tests DimTfW because Box5 is extruded 0.1 × DimTfW.
			If DimTfW.Value * 0.1 > 0 Then
				' Box5 is centered at Y = +0.4 × DimTfW and Z = 0.0125 × DimTfD − 0.5 × DimTfH,
				' which is half a plate thickness above the level −DimTfH / 2.
				boxCenter = New Vector(-DimTfD.Value * 0.5, (DimTfW.Value * 0.8) / 2, (DimTfD.Value * 0.025) / 2 - DimTfH.Value * 0.5)
				' This is a quarter turn about Z. Qz = Qw = 0.7071 makes entry 1 equal 1 and entry
				' 4 equal −1, so the X extrusion is turned onto the Y axis.
				boxRotation = New Vector(0.0, 0.0, (System.Math.PI / 2))
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				collection.Add(New Position(0, -DimTfD.Value / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top left point
				collection.Add(New Position(0, DimTfD.Value / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top right point
				collection.Add(New Position(0, DimTfD.Value / 2, (DimTfD.Value * 0.025) / 2, False)) 'bottom right point
				collection.Add(New Position(0, -DimTfD.Value / 2, (DimTfD.Value * 0.025) / 2, False)) 'bottom left point
				collection.Add(New Position(0, -DimTfD.Value / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top first point
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfW.Value * 0.1, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box5") = aGeom3D
			End If
			If DimTfH.Value * 0.1 > 0 Then
				' Box6 mirrors Box4, with the Y center negated to 0.0125 × DimTfD − 0.4 × DimTfW.
				boxCenter = New Vector(-DimTfD.Value / 2, (DimTfD.Value * 0.025) / 2 - (DimTfW.Value * 0.8) / 2, -(DimTfH.Value * 0.8) / 2)
				boxRotation = New Vector(0.0, (System.Math.PI / 2), 0.0)
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, -DimTfD.Value / 2, False)) 'left first point
				collection.Add(New Position(0, (DimTfD.Value * 0.025) / 2, -DimTfD.Value / 2, False)) 'left second point
				collection.Add(New Position(0, (DimTfD.Value * 0.025) / 2, DimTfD.Value / 2, False)) 'left third point
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, DimTfD.Value / 2, False)) 'left forth point
				collection.Add(New Position(0, -(DimTfD.Value * 0.025) / 2, -DimTfD.Value / 2, False)) 'top first point
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfH.Value * 0.1, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box6") = aGeom3D
			End If
			If DimTfW.Value * 0.1 > 0 Then
				boxCenter = New Vector(-DimTfD.Value * 0.5, -(DimTfW.Value * 0.8) / 2, (DimTfD.Value * 0.025) / 2 - DimTfH.Value * 0.5)
				' Box7 mirrors Box5: the Y center is negated and the quarter turn about Z is
				' reversed, so its extrusion runs along Y in the opposite direction.
				boxRotation = New Vector(0.0, 0.0, -(System.Math.PI / 2))
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				collection.Add(New Position(0, -DimTfD.Value / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top left point
				collection.Add(New Position(0, DimTfD.Value / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top right point
				collection.Add(New Position(0, DimTfD.Value / 2, (DimTfD.Value * 0.025) / 2, False)) 'bottom right point
				collection.Add(New Position(0, -DimTfD.Value / 2, (DimTfD.Value * 0.025) / 2, False)) 'bottom left point
				collection.Add(New Position(0, -DimTfD.Value / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top first point
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfW.Value * 0.1, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box7") = aGeom3D
			End If
			If DimTfH.Value * 0.1 > 0 Then
				' Box8 sits on the center line (Y = 0) at Z = DimTfH / 2. In X it sits at 0.0125 ×
				' DimTfD − 0.95 × DimTfD, half a plate thickness inside the body's far end at
				' −0.95 × DimTfD.
				boxCenter = New Vector((DimTfD.Value * 0.025) / 2 - DimTfD.Value * 0.95, 0.0, DimTfH.Value / 2)
				boxRotation = New Vector(0.0, (System.Math.PI / 2), 0.0)
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				collection.Add(New Position(0, -(DimTfW.Value * 0.1) / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top left point
				collection.Add(New Position(0, (DimTfW.Value * 0.1) / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top right point
				collection.Add(New Position(0, (DimTfW.Value * 0.1) / 2, (DimTfD.Value * 0.025) / 2, False)) 'bottom right point
				collection.Add(New Position(0, -(DimTfW.Value * 0.1) / 2, (DimTfD.Value * 0.025) / 2, False)) 'bottom left point
				collection.Add(New Position(0, -(DimTfW.Value * 0.1) / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top first point
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfH.Value * 0.1, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box8") = aGeom3D
			End If
			If DimTfH.Value * 0.1 > 0 Then
				' Box9 matches Box8 except that it sits at Z = −0.4 × DimTfH and its profile is
				' 0.15 × DimTfW wide instead of 0.1 ×.
				boxCenter = New Vector((DimTfD.Value * 0.025) / 2 - DimTfD.Value * 0.95, 0.0, -(DimTfH.Value * 0.8) / 2)
				boxRotation = New Vector(0.0, (System.Math.PI / 2), 0.0)
				aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
				aMatrix = aMatrix2 * aMatrix
				shapeHelper.SetActiveMatrix(New Matrix4X4)
				collection = New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
				collection.Add(New Position(0, -(DimTfW.Value * 0.15) / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top left point
				collection.Add(New Position(0, (DimTfW.Value * 0.15) / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top right point
				collection.Add(New Position(0, (DimTfW.Value * 0.15) / 2, (DimTfD.Value * 0.025) / 2, False)) 'bottom right point
				collection.Add(New Position(0, -(DimTfW.Value * 0.15) / 2, (DimTfD.Value * 0.025) / 2, False)) 'bottom left point
				collection.Add(New Position(0, -(DimTfW.Value * 0.15) / 2, -(DimTfD.Value * 0.025) / 2, False)) 'top first point
				aGeom3D = New Projection3d(New LineString3d(collection), (New Vector(1.0, 0.0, 0.0)), DimTfH.Value * 0.1, True)
				aGeom3D.Transform(aMatrix)
				SimplePhysical.Outputs("Box9") = aGeom3D
			End If
			Dim createAsSolid As Boolean = True
			'Sides of cover
			boxCenter = New Vector(-DimTfD.Value, -(DimTfW.Value * 0.1) / 4, (DimTfH.Value * 0.025) / 2)
			' Angles (0, π, π) give Qx = −1 and all other components 0, so the diagonal is (1, −1,
			' −1): a half turn about X. The center is (−DimTfD, −0.025 × DimTfW, 0.0125 × DimTfH).
			' Unlike the boxes, the cover is built without a guard.
			boxRotation = New Vector(0.0, System.Math.PI, System.Math.PI)
			aMatrix = GetTransformationMatrix(boxCenter, boxRotation)
			aMatrix = aMatrix2 * aMatrix

			shapeHelper.SetActiveMatrix(New Matrix4X4)
			Dim CollectionA As New System.Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
			' This is the narrow end of the cover. It spans X from −0.425 × DimTfW to 0.375 ×
			' DimTfW (0.8 × DimTfW wide) and Y within ±0.4125 × DimTfH, at Z = 0.05 × DimTfD. With
			' the defaults, X runs from −0.1417 to 0.1251 and Z is 0.0116.
			CollectionA.Add(New Position(-DimTfW.Value * 0.85 / 2 + (DimTfW.Value * 0.8), -(DimTfH.Value * 0.825) / 2, -(0 - DimTfD.Value * 0.05))) 'top first point
			CollectionA.Add(New Position(-DimTfW.Value * 0.85 / 2, -(DimTfH.Value * 0.825) / 2, -(0 - DimTfD.Value * 0.05))) 'top second point
			CollectionA.Add(New Position(-DimTfW.Value * 0.85 / 2, -(DimTfH.Value * 0.825) / 2 + DimTfH.Value * 0.825, -(0 - DimTfD.Value * 0.05))) 'top third point
			CollectionA.Add(New Position(-DimTfW.Value * 0.85 / 2 + (DimTfW.Value * 0.8), -(DimTfH.Value * 0.825) / 2 + DimTfH.Value * 0.825, -(0 - DimTfD.Value * 0.05))) 'top four point
			CollectionA.Add(New Position(-DimTfW.Value * 0.85 / 2 + (DimTfW.Value * 0.8), -(DimTfH.Value * 0.825) / 2, -(0 - DimTfD.Value * 0.05))) 'top first point
			Dim CollectionB As New System.Collections.ObjectModel.Collection(Of Position)
			' This is the wide end. It spans X within ±0.425 × DimTfW over the same Y range, at Z
			' = 0. Both ends share the edge at X = −0.425 × DimTfW, so the solid between them
			' tapers on one side only.
			CollectionB.Add(New Position(0 + (DimTfW.Value * 0.85 / 2), -(DimTfH.Value * 0.825) / 2, 0)) 'top first point
			CollectionB.Add(New Position(0 - (DimTfW.Value * 0.85 / 2), -(DimTfH.Value * 0.825) / 2, 0)) 'top second point
			CollectionB.Add(New Position(0 - (DimTfW.Value * 0.85 / 2), (DimTfH.Value * 0.825) / 2, 0)) 'top third point
			CollectionB.Add(New Position(0 + (DimTfW.Value * 0.85 / 2), (DimTfH.Value * 0.825) / 2, 0)) 'top forth point
			CollectionB.Add(New Position(0 + (DimTfW.Value * 0.85 / 2), -(DimTfH.Value * 0.825) / 2, 0)) 'top first point

			' Ruled3d builds the surface spanning the two closed rectangles, and the result is
			' stored as the cover solid.
			aGeom3D = New Ruled3d(New LineString3d(CollectionA), New LineString3d(CollectionB), True)
			' The constant matrix has 1s at entries 1, 6 and 8, which makes it an axis
			' permutation: under the layout used above, X goes to Y, Y to Z and Z to X. It is
			' combined with the cover's placement before the transform.
			aGeom3D.Transform(aMatrix * New Matrix4X4(New Double(15) {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("EccentricRectangularPrism1") = aGeom3D

			boxCenter = New Vector(0.0, 0.0, 0.0)
			boxRotation = New Vector(0.0, 0.0, 0.0)
			aMatrix2 = GetTransformationMatrix(boxCenter, boxRotation)

			boxCenter = New Vector(0.0, 0.0, 0.0)
			boxRotation = New Vector(0.0, 0.0, 0.0)
			aMatrix2 = GetTransformationMatrix(boxCenter, boxRotation)

			boxCenter = New Vector(0.0, 0.0, 0.0)
			boxRotation = New Vector(0.0, 0.0, 0.0)
			aMatrix2 = GetTransformationMatrix(boxCenter, boxRotation)

			boxCenter = New Vector(0.0, 0.0, 0.0)
			boxRotation = New Vector(0.0, 0.0, 0.0)
			aMatrix2 = GetTransformationMatrix(boxCenter, boxRotation)

			boxCenter = New Vector(0.0, 0.0, 0.0)
			boxRotation = New Vector(0.0, 0.0, 0.0)
			aMatrix2 = GetTransformationMatrix(boxCenter, boxRotation)

			boxCenter = New Vector(0.0, 0.0, 0.0)
			boxRotation = New Vector(0.0, 0.0, 0.0)
			aMatrix2 = GetTransformationMatrix(boxCenter, boxRotation)
		Catch ex As Exception
			' A bare Throw rethrows the caught exception with its original stack trace; nothing is
			' handled here.
			Throw
		End Try
	End Sub


#Region "Methods"
	''' <summary>
	''' Holds the occurrence cast to Equipment and is refreshed on each EvaluateAssembly.
	''' </summary>
	Private _equipment As Equipment

	Public Overrides Sub EvaluateAssembly()
		Try
			' DirectCast throws an InvalidCastException if the occurrence is not an Equipment, and
			' the Catch below passes that on.
			_equipment = DirectCast(Me.Occurrence, Equipment)

			' A datum point deleted by the user is left alone. Otherwise it is created on the
			' first run, or repositioned only while its behavior is not controlled by the user.
			If Not DatumPoint1.HasBeenDeletedByUser Then
				If DatumPoint1.Output Is Nothing Then
					DatumPoint1.Output = CreateDatumPoint1()
				ElseIf Me.IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
					EvaluateDatumPoint1(DatumPoint1.Output)
				End If
				' Independent deletion is allowed exactly when the user controls the datum point.
				DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
			End If

			' This runs after the datum point is settled; the implementation at the end of this
			' class has an empty body.
			EvaluateWeightCG(Me.Occurrence)
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Creates the reference-geometry datum shape at the origin and positions it at once through
	''' EvaluateDatumPoint1, so a new point gets the same placement as a re-evaluated one.
	''' </summary>
	Private Function CreateDatumPoint1() As BusinessObject

		Dim origin As New Position(0, 0, 0)

		' This local DatumPoint1 shadows the output field of the same name inside this function.
		' The result reaches the field only through the assignment in EvaluateAssembly.
		Dim DatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, _
				AxisDirection.UsePortDirection, origin, False)

		Dim datumPointBusinessobject As BusinessObject = DatumPoint1
		EvaluateDatumPoint1(datumPointBusinessobject)
		Return datumPointBusinessobject

	End Function

	''' <summary>
	''' Places the datum shape at (0, 0, 0) relative to the parent; the cast throws an
	''' InvalidCastException for any object that is not a GenericShape.
	''' </summary>
	Private Sub EvaluateDatumPoint1(ByVal shapeObject As BusinessObject)

		Dim datumShape As GenericShape = DirectCast(shapeObject, GenericShape)
		Dim datumPoint1Position As New Position(0, 0, 0)

		Me.SetChildPositonRelativeToParent(datumShape, datumPoint1Position)

	End Sub

	''' <summary>
	''' Returns the arc tangent in radians, within −π/2 to π/2.
	''' </summary>
	Private Function ArcTan(d As Double) As Double
		Return System.Math.Atan(d)
	End Function


	''' <summary>
	''' A plain holder for a pipe port definition's values; the constructor fills each field once.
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
		Public Sub New(pipePortDef As REFDATA.PipePortDef)
			EndPractice = pipePortDef.EndPractice
			EndPreparation = pipePortDef.EndPreparation
			EndStandard = pipePortDef.EndStandard
			FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
			FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
			FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
			FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

			' Only socket ends keep a flange projection and seating depth, taken from the socket
			' offset and socket depth; any other termination sets both to 0. The combined fields
			' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth keep the raw values
			' either way.
			If pipePortDef.TerminationClass = REFDATA.TerminationType.Socket Then
				FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
				SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
			Else
				FlangeProjection = 0.0
				SeatingDepth = 0.0
			End If
			' CInt converts the enum to an Integer, which then widens into the Long field.
			FlowDirection = CInt(pipePortDef.FlowDirection)
			ID = pipePortDef.Id
			LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
			LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
			' The NPD is split into its numeric size here and its units string on the next line.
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

#Region "ICustomWeightCG Members"
	''' <summary>
	''' EvaluateAssembly calls this with the occurrence; the body is empty, so no weight or center
	''' of gravity is set here.
	''' </summary>
	Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

	End Sub
#End Region
End Class
