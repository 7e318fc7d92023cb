' Builds a parametric equipment symbol whose solid body is assembled from extruded rectangles,
' cylinders and one trapezoid, and attaches a datum point and a cable port to it. ConstructOutputs
' reads the twelve inputs, builds each solid in a local frame and places it with a matrix from
' GetTransformationMatrix, usually combined with a shared frame TM. EvaluateAssembly then casts
' the occurrence into _equipment, which the cable-port methods read, and creates or refreshes the
' two assembly outputs unless the user deleted them or took over their behavior. The nested
' PipingPort class copies fields from a PipePortDef into plain members.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Outputs are added inside guards that depend on the inputs, so the set of named outputs in
''' SimplePhysical varies with the input values.
''' </summary>
<CacheOption(CacheOptionType.AllMembers), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class D2L_B
	Inherits EquipmentAssemblyDefinition
	Implements ICustomWeightCG

	''' <summary>
	''' Assigned at the start of EvaluateAssembly; CreateCablePort1 and EvaluateCablePort1
	''' dereference it, so they rely on EvaluateAssembly having run first.
	''' </summary>
	Private _equipment As Equipment

	<InputCatalogPart(1)> _
	Public InputCatalogPart As InputCatalogPart

	''' <summary>
	''' Each InputDouble gives the input index, name, description and default value; the defaults
	''' are the values used in the worked numbers below.
	''' </summary>
	<InputDouble(2, "DimGenA1", "A1", 0.1016)> _
	Public DimGenA1 As InputDouble
	<InputDouble(3, "DimH_LU", "Panel Low to Upper Height", 0.292608)> _
	Public DimH_LU As InputDouble
	<InputDouble(4, "DimH_LU2", "Panel Low to Upper Height2", 1.235202)> _
	Public DimH_LU2 As InputDouble
	<InputDouble(5, "DimH_U", "Panel Upper Height", 0.283464)> _
	Public DimH_U As InputDouble
	<InputDouble(6, "DimL_LU", "Panel Low to Upper Length", 0.046482)> _
	Public DimL_LU As InputDouble
	<InputDouble(7, "DimPnlH", "Panel Low Height", 0.1524)> _
	Public DimPnlH As InputDouble
	<InputDouble(8, "DimPnlH2", "Panel Low Height2", 0.4445)> _
	Public DimPnlH2 As InputDouble
	<InputDouble(9, "DimPlateDep", "Panel Plate Depth", 0.0381)> _
	Public DimPnlPltDep As InputDouble
	<InputDouble(10, "DimPlateLen", "Panel Plate Length", 0.3048)> _
	Public DimPnlPltLen As InputDouble
	<InputDouble(11, "DimPnlW", "Panel Low Width", 0.377952)> _
	Public DimPnlW As InputDouble
	<InputDouble(12, "DimW_U", "Panel Upper Width", 0.511048)> _
	Public DimW_U As InputDouble

	''' <summary>
	''' The datum point output is created once and then repositioned on each evaluation unless the
	''' user deleted it or controls its behavior.
	''' </summary>
	<AssemblyOutput(1, "DatumPoint1")> _
	<CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.ReadOnly)> _
	Public DatumPoint1 As AssemblyOutput
	''' <summary>
	''' The cable port output follows the same create-or-refresh rule as DatumPoint1; its position
	''' is computed in EvaluateCablePort1.
	''' </summary>
	<AssemblyOutput(2, "CablePort1")> _
	<CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ExposeOnlyValidationRule)> _
	Public CablePort1 As AssemblyOutput

	''' <summary>
	''' Every solid built in ConstructOutputs is stored in this aspect's Outputs under a fixed name.
	''' </summary>
	<Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
	Public SimplePhysical As AspectDefinition


	''' <summary>
	''' Converts Euler angles in radians (X, Y and Z components) into a quaternion using half-angle
	''' sines and cosines, expands it into a 3x3 rotation, and writes the translation into indices
	''' 12 to 14 with 1 at index 15. The function has no As clause, so its declared return is
	''' Object; EvaluateCablePort1 casts it with CType while the other callers assign it directly.
	''' Example: all angles zero gives x=y=z=0 and w=1, so the rotation part is the identity and the
	''' matrix is a pure translation.
	''' </summary>
	Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)

		'***Calculate the Transformation Matrix***

		Dim thetaSin As Double = System.Math.Sin(eulerAngles.Y / 2)
		Dim thetaCos As Double = System.Math.Cos(eulerAngles.Y / 2)
		Dim phiSin As Double = System.Math.Sin(eulerAngles.Z / 2)
		Dim phiCos As Double = System.Math.Cos(eulerAngles.Z / 2)
		Dim psiSin As Double = System.Math.Sin(eulerAngles.X / 2)
		Dim psiCos As Double = System.Math.Cos(eulerAngles.X / 2)

		Dim thetaCos_phiCos As Double = thetaCos * phiCos
		Dim thetaSin_phiSin As Double = thetaSin * phiSin

		' These are the quaternion components. For Z = 90 degrees alone, z = w = sqrt(2)/2 and x =
		' y = 0, so index 0 becomes 0, index 1 becomes 1 and index 4 becomes -1: the local X axis
		' turns onto Y.
		Dim x As Double = psiSin * thetaCos_phiCos - psiCos * thetaSin_phiSin
		Dim y As Double = psiCos * thetaSin * phiCos + psiSin * thetaCos * phiSin
		Dim z As Double = psiCos * thetaCos * phiSin - psiSin * thetaSin * phiCos
		Dim w As Double = psiCos * thetaCos_phiCos + psiSin * thetaSin_phiSin

		Dim transMatrix As New Matrix4X4()

		' Indices 0 to 2, 4 to 6 and 8 to 10 hold the rotation. For Y = 180 degrees, w is about 0
		' and y = 1, so indices 0 and 10 become -1 and index 5 stays 1. This flips X and Z, which
		' the mirrored parts below rely on.
		transMatrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
		transMatrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
		transMatrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
		transMatrix.SetIndexValue(3, 0)
		transMatrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
		transMatrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
		transMatrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
		transMatrix.SetIndexValue(7, 0)
		transMatrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
		transMatrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
		transMatrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
		transMatrix.SetIndexValue(11, 0)
		' The translation is stored unrotated, so every part's offset is given in the frame the
		' matrix is later combined into.
		transMatrix.SetIndexValue(12, translation.X)
		transMatrix.SetIndexValue(13, translation.Y)
		transMatrix.SetIndexValue(14, translation.Z)
		transMatrix.SetIndexValue(15, 1)

		Return transMatrix
	End Function

	''' <summary>
	''' Each solid follows the same pattern: a closed five-point rectangle in the local X=0 plane,
	''' centred on the origin, is extruded along +X, so the solid runs from x=0 to x=length and the
	''' translation fixes the centre of its starting face. Guards test that the extrusion length or
	''' height is positive, so a zero or negative input drops that output instead of building
	''' degenerate geometry.
	''' </summary>
	Protected Overrides Sub ConstructOutputs()

		Try

			' A single helper is reused for every part; its active matrix is reset before each
			' build so placement comes only from the explicit Transform calls.
			Dim oSymbolGeomHelper As New SymbolGeometryHelper

			'''Position
			Dim translation As Vector
			'''Orientation
			Dim eulerAngles As Vector
			Dim transMatrix5 As New Matrix4X4
			Dim TM As New Matrix4X4


			' DimL_LU/8 > 0 holds exactly when DimL_LU > 0; the cover plates are extruded by
			' DimL_LU/8.
			If DimL_LU.Value / 8 > 0 Then
				' With defaults, X = (0.377952*1.05 - 0.1524/2)/4 = 0.0801624; Y = -(0.0534543 +
				' 0.185928 + 0.01905 + 0.0086078) = -0.2670401; Z = -0.3048/5 = -0.06096. The
				' cover plates are not combined with TM, so these offsets are final.
				translation = New Vector((DimPnlW.Value * 1.05 - DimPnlH.Value / 2) / 4, -(DimL_LU.Value * 1.15) - DimL_LU.Value * 4 - (DimPnlPltDep.Value / 2) - (DimL_LU.Value / 3 / 1.8), -DimPnlPltLen.Value / 5)
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				' The fifth point repeats the first to close the rectangle: DimPnlPltDep wide in Y
				' and DimPnlPltLen tall in Z.
				oComplexString5.Add(New Position(0, -DimPnlPltDep.Value / 2, -DimPnlPltLen.Value / 2, False))
				oComplexString5.Add(New Position(0, DimPnlPltDep.Value / 2, -DimPnlPltLen.Value / 2, False))
				oComplexString5.Add(New Position(0, DimPnlPltDep.Value / 2, DimPnlPltLen.Value / 2, False))
				oComplexString5.Add(New Position(0, -DimPnlPltDep.Value / 2, DimPnlPltLen.Value / 2, False))
				oComplexString5.Add(New Position(0, -DimPnlPltDep.Value / 2, -DimPnlPltLen.Value / 2, False))

				Dim oGeometry5 As Geometry3d

				' The plate profile is extruded DimL_LU/8 along +X, which is 0.00581025 with
				' defaults.
				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimL_LU.Value / 8), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("CoverPlate") = oGeometry5
			End If

			If DimL_LU.Value / 8 > 0 Then
				' This is the mirror of CoverPlate in X; the Y and Z offsets are identical, so the
				' two plates sit symmetric about the YZ plane.
				translation = New Vector(-((DimPnlW.Value * 1.05 - DimPnlH.Value / 2) / 4), -(DimL_LU.Value * 1.15) - DimL_LU.Value * 4 - (DimPnlPltDep.Value / 2) - (DimL_LU.Value / 3 / 1.8), -DimPnlPltLen.Value / 5)
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -DimPnlPltDep.Value / 2, -DimPnlPltLen.Value / 2, False))
				oComplexString5.Add(New Position(0, DimPnlPltDep.Value / 2, -DimPnlPltLen.Value / 2, False))
				oComplexString5.Add(New Position(0, DimPnlPltDep.Value / 2, DimPnlPltLen.Value / 2, False))
				oComplexString5.Add(New Position(0, -DimPnlPltDep.Value / 2, DimPnlPltLen.Value / 2, False))
				oComplexString5.Add(New Position(0, -DimPnlPltDep.Value / 2, -DimPnlPltLen.Value / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimL_LU.Value / 8), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("CoverPlate2") = oGeometry5
			End If

			' TM is the shared frame for every part from BoltPlacement through UpperBox2, and it
			' must be computed before any of them. With defaults its translation is (0,
			' -0.2626285, -0.37465).
			translation = New Vector(0, -(DimL_LU.Value * 1.15) - DimL_LU.Value * 4 - (DimL_LU.Value / 3 / 2), -(DimPnlH2.Value / 2 + DimPnlH.Value))
			' Angles of 270 degrees about X and 180 degrees about Y, converted to radians as
			' GetTransformationMatrix expects.
			eulerAngles = New Vector(270 * (System.Math.PI / 180), 180 * (System.Math.PI / 180), 0)
			TM = GetTransformationMatrix(translation, eulerAngles)


			' This guard reduces to DimW_U > 0. The four bolt blocks have a section of DimH_U/8 by
			' DimL_LU/8 and are extruded by DimW_U/8.
			If DimW_U.Value / 8 > 0 Then
				' X = -DimW_U/2 puts this block at the left edge of the upper width. Y = DimPnlH +
				' DimPnlH2 + DimH_LU is 0.889508 with defaults.
				translation = New Vector(-(DimW_U.Value / 2), (DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value), (DimL_LU.Value * 1.15) + DimL_LU.Value * 4 + (DimL_LU.Value / 3 / 2) - (DimL_LU.Value / 8 / 2) - (DimL_LU.Value))
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				' Combining with TM keeps this part in the same frame as the other TM-based parts;
				' the cover plates above skip this step.
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimW_U.Value / 8), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("BoltPlacement") = oGeometry5
			End If

			If DimW_U.Value / 8 > 0 Then
				translation = New Vector((DimW_U.Value / 2), (DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value), (DimL_LU.Value * 1.15) + DimL_LU.Value * 4 + (DimL_LU.Value / 3 / 2) - (DimL_LU.Value / 8 / 2) - (DimL_LU.Value))
				' A 180-degree Z rotation flips local X, so a block placed at +DimW_U/2 extrudes
				' back toward the centre instead of outward past the edge.
				eulerAngles = New Vector(0, 0, (180 * (System.Math.PI / 180)))
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimW_U.Value / 8), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("BoltPlacement2") = oGeometry5
			End If

			If DimW_U.Value / 8 > 0 Then
				' Same as BoltPlacement2 but raised by DimH_U to 1.172972 with defaults, the top
				' edge of the upper section.
				translation = New Vector((DimW_U.Value / 2), (DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value), (DimL_LU.Value * 1.15) + DimL_LU.Value * 4 + (DimL_LU.Value / 3 / 2) - (DimL_LU.Value / 8 / 2) - (DimL_LU.Value))
				eulerAngles = New Vector(0, 0, (180 * (System.Math.PI / 180)))
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimW_U.Value / 8), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("BoltPlacement3") = oGeometry5
			End If


			If DimW_U.Value / 8 > 0 Then
				' Left-hand counterpart of BoltPlacement3; with no rotation it extrudes toward +X
				' from -DimW_U/2.
				translation = New Vector(-(DimW_U.Value / 2), (DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value), (DimL_LU.Value * 1.15) + DimL_LU.Value * 4 + (DimL_LU.Value / 3 / 2) - (DimL_LU.Value / 8 / 2) - (DimL_LU.Value))
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimL_LU.Value / 8) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimL_LU.Value / 8) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimW_U.Value / 8), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("BoltPlacement4") = oGeometry5
			End If

			' This guard reduces to DimPnlH > 0. Blocks 5 to 8 have a section of DimPnlH/3 by
			' DimL_LU/3, are extruded DimPnlH/1.5 and sit at Z = DimL_LU*5.15.
			If DimPnlH.Value / 1.5 > 0 Then
				translation = New Vector(DimPnlW.Value / 2, DimPnlH.Value + DimPnlH2.Value, (DimL_LU.Value * 1.15) + DimL_LU.Value * 4)
				' A 180-degree Y rotation reverses local X, the same inward-extrusion trick used
				' for the +X bolt blocks, here done through Y.
				eulerAngles = New Vector(0, 180 * (System.Math.PI / 180), 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH.Value / 3) / 2, (DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, (DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), DimPnlH.Value / 1.5, True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("BoltPlacement5") = oGeometry5
			End If

			If DimPnlH.Value / 1.5 > 0 Then
				translation = New Vector(-(DimPnlW.Value / 2), DimPnlH.Value + DimPnlH2.Value, (DimL_LU.Value * 1.15) + DimL_LU.Value * 4)
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH.Value / 3) / 2, (DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, (DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), DimPnlH.Value / 1.5, True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("BoltPlacement6") = oGeometry5
			End If

			If DimPnlH.Value / 1.5 > 0 Then
				' Blocks 7 and 8 repeat 6 and 5 at Y = DimPnlH instead of DimPnlH + DimPnlH2,
				' forming a lower pair.
				translation = New Vector(-(DimPnlW.Value / 2), DimPnlH.Value, (DimL_LU.Value * 1.15) + DimL_LU.Value * 4)
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH.Value / 3) / 2, (DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, (DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), DimPnlH.Value / 1.5, True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("BoltPlacement7") = oGeometry5
			End If


			If DimPnlH.Value / 1.5 > 0 Then
				translation = New Vector(DimPnlW.Value / 2, DimPnlH.Value, (DimL_LU.Value * 1.15) + DimL_LU.Value * 4)
				eulerAngles = New Vector(0, 180 * (System.Math.PI / 180), 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH.Value / 3) / 2, (DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, (DimL_LU.Value / 3) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH.Value / 3) / 2, -(DimL_LU.Value / 3) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), DimPnlH.Value / 1.5, True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("BoltPlacement8") = oGeometry5
			End If

			Dim ifHindger As Boolean = True

			'Hindge
			''Position
			''Orientation
			translation = New Vector(0, (DimPnlH2.Value + DimPnlH.Value * 2 - DimPnlH.Value / 4), -(DimL_LU.Value / 8) / 2)
			' The trapezoid is always built, with no guard. Its placement Y is DimPnlH2 +
			' 1.75*DimPnlH, 0.7112 with defaults, and it is rotated 90 degrees about Z.
			eulerAngles = New Vector(0, 0, 90 * (System.Math.PI / 180))
			Dim transMatrix16 As New Matrix4X4
			transMatrix16 = GetTransformationMatrix(translation, eulerAngles)
			transMatrix16 = TM * transMatrix16
			oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
			Dim oGeometry16 As Geometry3d


			' The trapezoid is made by the helper in the occurrence's connection, with its
			' dimensions scaled from DimPnlH and DimL_LU.
			oGeometry16 = oSymbolGeomHelper.CreateTrapezoid(OccurrenceConnection, DimPnlH.Value * 1.5, DimL_LU.Value / 8, DimPnlH.Value / 1.5, DimL_LU.Value / 4, DimPnlH.Value / 2, True)

			' The constant matrix holds only 0s and 1s in a cyclic axis permutation, so it
			' reorients the trapezoid as the helper returns it before the placement matrix
			' applies.
			oGeometry16.Transform(transMatrix16 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
			SimplePhysical.Outputs("BoltPlacement9") = oGeometry16


			' The guard tests the cylinder length (DimPnlH2 + 2*DimPnlH)/8, which is 0.0936625
			' with defaults.
			If (DimPnlH2.Value + DimPnlH.Value * 2) / 8 > 0 Then
				' The radius 0.13/20 = 0.0065 is added to the half width 0.1984248, giving X =
				' 0.2049248, so the cylinder sits outside the LowerBox side face.
				translation = New Vector(((DimPnlW.Value * 1.05) / 2) + (0.13 / 20), DimPnlH.Value, (DimL_LU.Value * 1.15) / 2)
				eulerAngles = New Vector(0, 0, (90 * (System.Math.PI / 180)))
				Dim transMatrix15 As New Matrix4X4
				transMatrix15 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix15 = TM * transMatrix15

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
				Dim oGeometry15 As Geometry3d

				' The same literal radius appears in the translation above; both must change
				' together to keep the cylinder against the box.
				oGeometry15 = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, (0.13 / 20), (DimPnlH2.Value + DimPnlH.Value * 2) / 8)
				oGeometry15.Transform(transMatrix15)

				SimplePhysical.Outputs("Hindge") = oGeometry15
			End If



			If (DimPnlH2.Value + DimPnlH.Value * 2) / 8 > 0 Then
				' This Y equals DimPnlH + DimPnlH2 minus one cylinder length, placing the second
				' cylinder one length below the first's upper offset line.
				translation = New Vector(((DimPnlW.Value * 1.05) / 2) + (0.13 / 20), (DimPnlH.Value + DimPnlH2.Value) - ((DimPnlH2.Value + DimPnlH.Value * 2) / 8), (DimL_LU.Value * 1.15) / 2)
				eulerAngles = New Vector(0, 0, (90 * (System.Math.PI / 180)))
				Dim transMatrix15 As New Matrix4X4
				transMatrix15 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix15 = TM * transMatrix15

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())
				Dim oGeometry15 As Geometry3d

				oGeometry15 = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, (0.13 / 20), (DimPnlH2.Value + DimPnlH.Value * 2) / 8)
				oGeometry15.Transform(transMatrix15)

				SimplePhysical.Outputs("Hindge2") = oGeometry15
			End If

			' LowerBox is DimPnlH2 + 2*DimPnlH tall and DimL_LU*1.15 deep, extruded DimPnlW*1.05
			' wide.
			If DimPnlW.Value * 1.05 > 0 Then
				' Because the profile is centred, offsetting by half of each size makes the box
				' span X from -0.1984248 to +0.1984248, Y from 0 to 0.7493 and Z from 0 to
				' 0.0534543 with defaults.
				translation = New Vector(-((DimPnlW.Value * 1.05) / 2), (DimPnlH2.Value + DimPnlH.Value * 2) / 2, (DimL_LU.Value * 1.15) / 2)
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2, -(DimL_LU.Value * 1.15) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2) / 2, -(DimL_LU.Value * 1.15) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2) / 2, (DimL_LU.Value * 1.15) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2, (DimL_LU.Value * 1.15) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2, -(DimL_LU.Value * 1.15) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimPnlW.Value * 1.05), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("LowerBox") = oGeometry5
			End If

			' The guard tests the LowerBox2 width, DimPnlW*1.05 - DimPnlH/2.
			If (DimPnlW.Value * 1.05) - DimPnlH.Value / 2 > 0 Then
				' Starting at -half width + DimPnlH/4 and shortening the width by DimPnlH/2 insets
				' the box by DimPnlH/4 on each side. Its Y span is 0.0381 to 0.7112 with defaults,
				' inset by the same amount top and bottom. Z spans DimL_LU*1.15 to DimL_LU*5.15,
				' directly behind LowerBox.
				translation = New Vector(-((DimPnlW.Value * 1.05) / 2) + (DimPnlH.Value / 4), ((DimPnlH2.Value + DimPnlH.Value * 2 - (DimPnlH.Value / 2)) / 2) + (DimPnlH.Value / 4), (DimL_LU.Value * 4) / 2 + (DimL_LU.Value * 1.15))
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				oComplexString5.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2 - (DimPnlH.Value / 2)) / 2, -(DimL_LU.Value * 4) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2 - (DimPnlH.Value / 2)) / 2, -(DimL_LU.Value * 4) / 2, False))
				oComplexString5.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2 - (DimPnlH.Value / 2)) / 2, (DimL_LU.Value * 4) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2 - (DimPnlH.Value / 2)) / 2, (DimL_LU.Value * 4) / 2, False))
				oComplexString5.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2 - (DimPnlH.Value / 2)) / 2, -(DimL_LU.Value * 4) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimPnlW.Value * 1.05) - (DimPnlH.Value / 2), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("LowerBox2") = oGeometry5
			End If

			' The guard and the cylinder length use the same expression. With defaults it is
			' (1.235202 - 0.7493) - (0.283464 + 0.283464/1.87) + 0.0762 = 0.127053, so the
			' terminals exist.
			If (DimH_LU2.Value - (DimPnlH2.Value + DimPnlH.Value * 2)) - (DimH_U.Value + DimH_U.Value / 1.87) + (DimPnlH.Value / 2) > 0 Then
				' X = -(0.1984248 + 0.0381)/3 = -0.0788416 with defaults; Terminal2 uses the
				' positive value. Y starts at the LowerBox top less DimPnlH/4.
				translation = New Vector(-((DimPnlW.Value * 1.05) / 2 + (DimPnlH.Value / 4)) / 3, (DimPnlH2.Value + DimPnlH.Value * 2) - (DimPnlH.Value / 4), (DimL_LU.Value * 3.5) / 2.5 + (DimL_LU.Value * 1.15))
				eulerAngles = New Vector(0, 0, 90 * (System.Math.PI / 180))
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oGeometry15 As Geometry3d

				' The radius is DimPnlH/4 and the length is the expression tested in the guard, so
				' a non-positive length skips the cylinder.
				oGeometry15 = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimPnlH.Value / 2) / 2, (DimH_LU2.Value - (DimPnlH2.Value + DimPnlH.Value * 2)) - (DimH_U.Value + DimH_U.Value / 1.87) + (DimPnlH.Value / 2))
				oGeometry15.Transform(transMatrix5)

				SimplePhysical.Outputs("Terminal") = oGeometry15
			End If

			If (DimH_LU2.Value - (DimPnlH2.Value + DimPnlH.Value * 2)) - (DimH_U.Value + DimH_U.Value / 1.87) + (DimPnlH.Value / 2) > 0 Then
				translation = New Vector(((DimPnlW.Value * 1.05) / 2 + (DimPnlH.Value / 4)) / 3, (DimPnlH2.Value + DimPnlH.Value * 2) - (DimPnlH.Value / 4), (DimL_LU.Value * 3.5) / 2.5 + (DimL_LU.Value * 1.15))
				eulerAngles = New Vector(0, 0, 90 * (System.Math.PI / 180))
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oGeometry15 As Geometry3d

				oGeometry15 = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimPnlH.Value / 2) / 2, (DimH_LU2.Value - (DimPnlH2.Value + DimPnlH.Value * 2)) - (DimH_U.Value + DimH_U.Value / 1.87) + (DimPnlH.Value / 2))
				oGeometry15.Transform(transMatrix5)

				SimplePhysical.Outputs("Terminal2") = oGeometry15
			End If

			' The guard reduces to DimW_U > 0. Both upper boxes are extruded 7/8 of DimW_U and
			' start at minus half that, so they are centred in X.
			If (DimW_U.Value - (DimW_U.Value / 8)) > 0 Then
				' The box height is DimH_U*1.4 (DimH_U + DimH_U/2.5). Centring it at DimH_LU2
				' minus half that height puts its top exactly at DimH_LU2.
				translation = New Vector(-((DimW_U.Value - (DimW_U.Value / 8)) / 2), -((DimH_U.Value + (DimH_U.Value / 2.5)) / 2) + (DimH_LU2.Value), (-(DimL_LU.Value / 2) - (DimL_LU.Value / 8) + (DimL_LU.Value * 1.15)))
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				' UpperBox is DimL_LU/2 deep; centred at Z = DimL_LU*(1.15 - 0.625), it spans
				' 0.275 to 0.775 times DimL_LU.
				oComplexString5.Add(New Position(0, -(DimH_U.Value + (DimH_U.Value / 2.5)) / 2, -(DimL_LU.Value / 2) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value + (DimH_U.Value / 2.5)) / 2, -(DimL_LU.Value / 2) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value + (DimH_U.Value / 2.5)) / 2, (DimL_LU.Value / 2) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value + (DimH_U.Value / 2.5)) / 2, (DimL_LU.Value / 2) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value + (DimH_U.Value / 2.5)) / 2, -(DimL_LU.Value / 2) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimW_U.Value - (DimW_U.Value / 8)), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("UpperBox") = oGeometry5
			End If

			If (DimW_U.Value - (DimW_U.Value / 8)) > 0 Then
				translation = New Vector(-((DimW_U.Value - (DimW_U.Value / 8)) / 2), -((DimH_U.Value + (DimH_U.Value / 2.5)) / 2) + (DimH_LU2.Value), (DimL_LU.Value * 3.5) / 2.5 + (DimL_LU.Value * 1.15))
				eulerAngles = New Vector(0, 0, 0)
				transMatrix5 = GetTransformationMatrix(translation, eulerAngles)
				transMatrix5 = TM * transMatrix5

				oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4())

				Dim oComplexString5 As Collection(Of Position) = New Collection(Of Position)()
				' UpperBox2 is DimL_LU*3.5 deep and centred at DimL_LU*2.55, so it spans 0.8 to
				' 4.3 times DimL_LU, overlapping UpperBox in Z.
				oComplexString5.Add(New Position(0, -(DimH_U.Value + (DimH_U.Value / 2.5)) / 2, -(DimL_LU.Value * 3.5) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value + (DimH_U.Value / 2.5)) / 2, -(DimL_LU.Value * 3.5) / 2, False))
				oComplexString5.Add(New Position(0, (DimH_U.Value + (DimH_U.Value / 2.5)) / 2, (DimL_LU.Value * 3.5) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value + (DimH_U.Value / 2.5)) / 2, (DimL_LU.Value * 3.5) / 2, False))
				oComplexString5.Add(New Position(0, -(DimH_U.Value + (DimH_U.Value / 2.5)) / 2, -(DimL_LU.Value * 3.5) / 2, False))

				Dim oGeometry5 As Geometry3d

				oGeometry5 = New Projection3d(New LineString3d(oComplexString5), New Vector(1, 0, 0), (DimW_U.Value - (DimW_U.Value / 8)), True)
				oGeometry5.Transform(transMatrix5)

				SimplePhysical.Outputs("UpperBox2") = oGeometry5
			End If

			translation = New Vector(0, -(DimL_LU.Value * 1.15) - DimL_LU.Value * 4 - (DimL_LU.Value / 3 / 2), -(DimPnlH2.Value / 2 + DimPnlH.Value))
			eulerAngles = New Vector(270 * (System.Math.PI / 180), 180 * (System.Math.PI / 180), 0)
			TM = GetTransformationMatrix(translation, eulerAngles)

			translation = New Vector(0, -(DimL_LU.Value * 1.15) - DimL_LU.Value * 4 - (DimL_LU.Value / 3 / 2), -(DimPnlH2.Value / 2 + DimPnlH.Value))
			eulerAngles = New Vector(270 * (System.Math.PI / 180), 180 * (System.Math.PI / 180), 0)
			TM = GetTransformationMatrix(translation, eulerAngles)

			translation = New Vector(0, -(DimL_LU.Value * 1.15) - DimL_LU.Value * 4 - (DimL_LU.Value / 3 / 2), -(DimPnlH2.Value / 2 + DimPnlH.Value))
			eulerAngles = New Vector(270 * (System.Math.PI / 180), 180 * (System.Math.PI / 180), 0)
			TM = GetTransformationMatrix(translation, eulerAngles)

			translation = New Vector(0, -(DimL_LU.Value * 1.15) - DimL_LU.Value * 4 - (DimL_LU.Value / 3 / 2), -(DimPnlH2.Value / 2 + DimPnlH.Value))
			eulerAngles = New Vector(270 * (System.Math.PI / 180), 180 * (System.Math.PI / 180), 0)
			TM = GetTransformationMatrix(translation, eulerAngles)

			translation = New Vector(0, -(DimL_LU.Value * 1.15) - DimL_LU.Value * 4 - (DimL_LU.Value / 3 / 2), -(DimPnlH2.Value / 2 + DimPnlH.Value))
			eulerAngles = New Vector(270 * (System.Math.PI / 180), 180 * (System.Math.PI / 180), 0)
			TM = GetTransformationMatrix(translation, eulerAngles)

			translation = New Vector(0, -(DimL_LU.Value * 1.15) - DimL_LU.Value * 4 - (DimL_LU.Value / 3 / 2), -(DimPnlH2.Value / 2 + DimPnlH.Value))
			eulerAngles = New Vector(270 * (System.Math.PI / 180), 180 * (System.Math.PI / 180), 0)
			TM = GetTransformationMatrix(translation, eulerAngles)

		Catch ex As Exception
			' A bare Throw rethrows the caught exception with its original stack trace.
			Throw
		End Try
	End Sub


	''' <summary>
	''' The datum point is handled first, then the cable port, then the weight and CG hook. For each
	''' output, nothing happens if the user deleted it; if absent it is created; otherwise it is
	''' recomputed only when the user has not taken over its behavior.
	''' </summary>
	Public Overrides Sub EvaluateAssembly()
		Try
			' Must run before any cable-port method, because those read _equipment.Part and
			' _equipment.Matrix.
			_equipment = CType(Occurrence, Equipment)

			If Not DatumPoint1.HasBeenDeletedByUser Then
				If DatumPoint1.Output Is Nothing Then
					DatumPoint1.Output = CreateDatumPoint1()
				ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
					EvaluateDatumPoint1(DatumPoint1.Output)
				End If
				' CanDeleteIndependently is set from the same user-control test, so an output the
				' user has taken over can be deleted independently and one still driven here
				' cannot.
				DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
			End If

			If Not CablePort1.HasBeenDeletedByUser Then
				If CablePort1.Output Is Nothing Then
					CablePort1.Output = CreateCablePort1()
				ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
					EvaluateCablePort1(CablePort1.Output)
				End If
				CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
			End If

			' This calls the class's own empty implementation, so it sets no weight or CG values.
			EvaluateWeightCG(Occurrence)


		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Builds port number 1 from the equipment's part number, then positions it through
	''' EvaluateCablePort1, so creation and later refreshes share one placement rule.
	''' </summary>
	Private Function CreateCablePort1() As BusinessObject
		Dim output1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
		output1.PortConstraint.ReferenceGeometry = CablePort1.Output
		Dim output As BusinessObject = output1
		EvaluateCablePort1(output)
		Return output
	End Function

	''' <summary>
	''' Recomputes location and normal from the current inputs on each refresh, combining the
	''' equipment matrix with a local placement.
	''' </summary>
	Private Sub EvaluateCablePort1(businessObject As BusinessObject)
		Dim output As CablePort = CType(businessObject, CablePort)

		output.PortConstraint.PortPlacementType = PortPlacementType.RelativeToWorldOriginEquipment

		' With defaults the local offset is (0, -0.1016, -0.37465 + 1.235202) = (0, -0.1016,
		' 0.860552).
		Dim translation As New Vector(0, -DimGenA1.Value, -(DimPnlH2.Value + DimPnlH.Value * 2) / 2 + DimH_LU2.Value)
		' The Y angle is pi/2 in radians. GetTransformationMatrix then gives w = y = sqrt(2)/2, so
		' indices 0 to 2 of its rotation become (0, 0, -1).
		Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
		' The equipment matrix is the left factor, so the port moves and turns with the equipment
		' occurrence.
		Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

		' Only the origin and X axis of the combined matrix are used: the origin gives the
		' location and the X axis gives the port normal.
		output.Location = matrix.Origin
		output.NormalVector = matrix.XAxis
	End Sub

	Private Function CreateDatumPoint1() As BusinessObject
		Dim origin As New Position(0, 0, 0)
		' The datum shape is created with the fixed aspect value 256 and the given axis direction
		' at the origin, then positioned by EvaluateDatumPoint1.
		Dim output1 As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), AxisDirection.NoAxisNorthWestDown, origin, False)
		Dim output As BusinessObject = output1
		EvaluateDatumPoint1(output)
		Return output
	End Function

	''' <summary>
	''' On each refresh the datum shape is set at (0, 0, 0) relative to its parent, so it stays at
	''' the equipment origin whatever the inputs.
	''' </summary>
	Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
		Dim output As GenericShape = CType(businessObject, GenericShape)
		Dim relativeOrigin = New Position(0, 0, 0)
		SetChildPositonRelativeToParent(output, relativeOrigin)
	End Sub


	''' <summary>
	''' Returns Math.Atan of the argument, an angle in radians between -pi/2 and pi/2.
	''' </summary>
	Private Function ArcTan(d As Double) As Double
		Return Math.Atan(d)
	End Function

	''' <summary>
	''' The ICustomWeightCG implementation has an empty body.
	''' </summary>
	Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
	End Sub


	''' <summary>
	''' This class holds a flat copy of a pipe port definition's dimensional and classification
	''' values in Friend fields.
	''' </summary>
	Private Class PipingPort

		''' <summary>
		''' Each field is copied directly from the definition, except FlangeProjection and
		''' SeatingDepth, which depend on TerminationClass.
		''' </summary>
		Friend Sub New(pipePortDef As PipePortDef)
			Me.EndPractice = pipePortDef.EndPractice
			Me.EndPreparation = pipePortDef.EndPreparation
			Me.EndStandard = pipePortDef.EndStandard
			Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
			Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
			Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
			Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
			' Only TerminationClass 5 takes FlangeProjection and SeatingDepth from the definition;
			' any other class sets both to 0, while the combined source fields are still copied
			' unchanged below.
			If pipePortDef.TerminationClass = 5 Then
				Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
				Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
			Else
				Me.FlangeProjection = 0
				Me.SeatingDepth = 0
			End If
			' CLng converts the definition's flow direction into the Long field.
			Me.FlowDirection = CLng(pipePortDef.FlowDirection)
			Me.ID = pipePortDef.Id
			Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
			Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
			' The nominal diameter is split into its size value and its units string.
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

		Friend EndPractice As Long
		Friend EndPreparation As Long
		Friend EndStandard As Long
		Friend FlangeOrHubOutsideDiameter As Double
		Friend FlangeOrHubThickness As Double
		Friend FlangeOrMechanicalGrooveWidth As Double
		Friend FlangeProjection As Double
		Friend FlangeProjectionOrSocketOffset As Double
		Friend FlowDirection As Long
		Friend ID As String
		Friend LinerThicknessAtFaceOfFlange As Double
		Friend LinerThicknessAtInsideDiameter As Double
		Friend NPD As Double
		Friend NPDUnitType As String
		Friend PipingInsideDiameter As Double
		Friend PipingOutsideDiameter As Double
		Friend PipingPointBasis As Long
		Friend PortIndex As Long
		Friend PressureRating As Long
		Friend RaisedFaceOrSocketDiameter As Double
		Friend RatingPractice As Long
		Friend ReinforcedWallThickness As Double
		Friend SchedulePractice As Long
		Friend ScheduleThickness As Long
		Friend SeatingDepth As Double
		Friend SeatingOrGrooveOrSocketDepth As Double
		Friend TerminationClass As Long
		Friend TerminationSubClass As Long
		Friend WallThicknessOrGrooveSetback As Double
	End Class

End Class
