' Builds the symbol for a piece of equipment whose shapes are a cone, stacked cylinders, four
' ruled hinge bars and an elliptical dish, all sized from five length inputs, plus a datum point
' and a cable port. ConstructOutputs places each shape in the Physical aspect with its own matrix
' from GetTransformationMatrix. EvaluateAssembly creates or re-evaluates the datum and the port on
' each evaluation. It must set _equipment first, because the port methods read that field. The
' weight and CG hook is called last.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Several Physical outputs are added only when a dimension test passes, so the set of named
''' outputs depends on the inputs.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs, SymbolVersion("1.0.0.0")> _
Public Class VMVLConePendant
	Inherits EquipmentAssemblyDefinition
	Implements ICustomWeightCG

	'' Assembly Inputs
	'Specify InputCatalogPart by using its index
	<InputCatalogPart(1)> _
	Public InputCatalogPart As InputCatalogPart
	'Specify double value inputs
	<InputDouble(2, "DimHatDep", "Hat Depth", 0.157988)> _
	Public DimHatDep As InputDouble

	''' <summary>
	''' Only the hinge bars use this value, through (DimHatWid - DimHeadDia) / 2, which is the outer
	''' offset of each bar's narrow end.
	''' </summary>
	<InputDouble(3, "DimHatWid", "Hat Width", 0.295148)> _
	Public DimHatWid As InputDouble

	''' <summary>
	''' Sets the total depth. Housing is built only when this exceeds 1.7333 × DimHatDep, and the
	''' LED depth is derived from it.
	''' </summary>
	<InputDouble(4, "DimHeadDep", "Head Depth", 0.386588)> _
	Public DimHeadDep As InputDouble

	''' <summary>
	''' Sets the radius of the cone base, the hat, the lumenaire and the LED, and the sideways
	''' offset of the hinges.
	''' </summary>
	<InputDouble(5, "DimHeadDia", "Head Diameter", 0.258572)> _
	Public DimHeadDia As InputDouble

	''' <summary>
	''' Used only as the Housing radius (DimHousDia / 2).
	''' </summary>
	<InputDouble(6, "DimHousDia", "Housing Diameter", 0.258572)> _
	Public DimHousDia As InputDouble

	'Assembly Outputs
	<AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
	Public DatumPoint1 As AssemblyOutput
	''' <summary>
	''' A cable port whose location and normal EvaluateCablePort1 recomputes from the equipment
	''' matrix unless the user has taken control of it.
	''' </summary>
	<AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
	Public CablePort1 As AssemblyOutput
	''' <summary>
	''' Holds the occurrence cast to Equipment. EvaluateAssembly sets it before the port methods
	''' run, and the field stays Nothing until then.
	''' </summary>
	Private _equipment As Equipment

	''' <summary>
	''' Every shape from ConstructOutputs goes into this aspect by name, for example "Cone", "Hat"
	''' or "Housing".
	''' </summary>
	<Aspect("Physical", "Physical Aspect", CType(1, AspectID))> _
	Public SimplePhysical As AspectDefinition

       ''' <summary>
       ''' Turns Euler angles (radians) into a rotation through a quaternion, then adds the
       ''' translation. The result is returned as Object, so EvaluateCablePort1 casts it to
       ''' Matrix4X4.
       ''' </summary>
       Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
           ' Half-angle sines and cosines, because the quaternion components are built from angle
           ' / 2.
           Dim fSinBy2 As Double = System.Math.Sin(eulerAngles.Y / 2)
           Dim fCosBy2 As Double = System.Math.Cos(eulerAngles.Y / 2)
           Dim fSinBz2 As Double = System.Math.Sin(eulerAngles.Z / 2)
           Dim fCosBz2 As Double = System.Math.Cos(eulerAngles.Z / 2)
           Dim fSinBx2 As Double = System.Math.Sin(eulerAngles.X / 2)
           Dim fCosBx2 As Double = System.Math.Cos(eulerAngles.X / 2)

           Dim D As Double = fCosBy2 * fCosBz2 'ps1, ps2, ps3 calculation
           Dim E As Double = fSinBy2 * fSinBz2
           Dim F As Double = fSinBx2 * D - fCosBx2 * E
           Dim G As Double = fCosBx2 * fSinBy2 * fCosBz2 + fSinBx2 * fCosBy2 * fSinBz2
           Dim H As Double = fCosBx2 * fCosBy2 * fSinBz2 - fSinBx2 * fSinBy2 * fCosBz2
           Dim I As Double = fCosBx2 * D + fSinBx2 * E

           ' Entries 0-2, 4-6 and 8-10 hold where the local X, Y and Z axes point. For angles (0,
           ' π/2, 0): F = H = 0 and G = I = 0.7071, which gives X → (0, 0, -1) and Z → (1, 0, 0).
           Dim oTransMatrix As New Matrix4X4()
           oTransMatrix.SetIndexValue(0, I * I + F * F - G * G - H * H)
           oTransMatrix.SetIndexValue(1, 2 * F * G + 2 * I * H)
           oTransMatrix.SetIndexValue(2, 2 * F * H - 2 * I * G)
           oTransMatrix.SetIndexValue(3, 0)

           oTransMatrix.SetIndexValue(4, 2 * F * G - 2 * I * H)
           oTransMatrix.SetIndexValue(5, I * I - F * F + G * G - H * H)
           oTransMatrix.SetIndexValue(6, 2 * G * H + 2 * I * F)
           oTransMatrix.SetIndexValue(7, 0)

           oTransMatrix.SetIndexValue(8, 2 * F * H + 2 * I * G)
           oTransMatrix.SetIndexValue(9, 2 * G * H - 2 * I * F)
           oTransMatrix.SetIndexValue(10, I * I - F * F - G * G + H * H)
           oTransMatrix.SetIndexValue(11, 0)

           ' The translation goes into entries 12-14 with 1 in entry 15, so the matrix is a rigid
           ' move with no scale.
           oTransMatrix.SetIndexValue(12, translation.X)
           oTransMatrix.SetIndexValue(13, translation.Y)
           oTransMatrix.SetIndexValue(14, translation.Z)
           oTransMatrix.SetIndexValue(15, 1)

           Return oTransMatrix
       End Function


	''' <summary>
	''' Builds each primitive at the origin and then moves it with its own matrix. With the default
	''' inputs, the shapes run along local Z from 0 to about -0.355.
	''' </summary>
	Protected Overrides Sub ConstructOutputs()
		Try
			Dim NewSymbolGeomHelper As New SymbolGeometryHelper

               Dim oFace1P1, oFace1P2 As Collection(Of Position)

               Dim oPlacePoint As Vector
               Dim vBase As Vector

               ' Built from a zero translation and zero angles, oTransMatrix is an identity
               ' placement, so each "oTransMatrix * oBCMatrix" below keeps only the local
               ' placement.
               Dim oBCMatrix As New Matrix4X4
               Dim oTransMatrix As New Matrix4X4
               oPlacePoint = New Vector(0, 0, 0)
               vBase = New Vector(0, 0, 0)
               oTransMatrix = GetTransformationMatrix(oPlacePoint, vBase)

               Dim oGeometry As Geometry3d

               'Set the output
               oPlacePoint = New Vector(0, 0, -(DimHatDep.Value * (2 / 3)))
               ' A rotation of -π/2 about Y sends local X to +Z, the opposite direction to the
               ' +π/2 pieces. The cone sits at depth HatDep × 2/3.
               vBase = New Vector(0, -Math.PI / 2, 0)
               oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
               oBCMatrix = oTransMatrix * oBCMatrix

               ' The helper's active matrix is reset to a fresh Matrix4X4 before each primitive,
               ' so only the Transform call positions the shape.
               NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
               ' The cone length is HatDep × 2/3 − HatDep × 0.02, for example 0.105325 − 0.00316 =
               ' 0.102166. The cone is built even when the tests below skip their parts.
               oGeometry = NewSymbolGeomHelper.CreateEccentricCone(OccurrenceConnection, DimHeadDia.Value / 2, 0.0127, (DimHatDep.Value * (2 / 3) - DimHatDep.Value * 0.02), 0)
               oGeometry.Transform(oBCMatrix)
               SimplePhysical.Outputs("Cone") = oGeometry

               ' HatDep × 0.02 > 0 holds exactly when HatDep > 0. The same holds for the HatDep /
               ' 3 tests below, so a zero or negative HatDep drops all of them together.
               If CBool(DimHatDep.Value * 0.02 > 0) Then
                   oPlacePoint = New Vector(0, 0, 0)
                   vBase = New Vector(0, Math.PI / 2, 0)
                   oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
                   oBCMatrix = oTransMatrix * oBCMatrix

                   NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                   ' The tip length HatDep × 0.02 plus the cone length adds up to HatDep × 2/3,
                   ' the cone's placement depth. The tip therefore covers the gap from the origin
                   ' to the cone.
                   oGeometry = NewSymbolGeomHelper.CreateCylinder(OccurrenceConnection, 0.0127, (DimHatDep.Value * 0.02))
                   oGeometry.Transform(oBCMatrix)
                   SimplePhysical.Outputs("ConeTip") = oGeometry

               End If

               ' Hat and HatLower both start at depth HatDep and run HatDep / 3 in opposite
               ' directions. HatLower's radius is 98% of the hat's.
               If CBool(DimHatDep.Value / 3 > 0) Then
                   oPlacePoint = New Vector(0, 0, -DimHatDep.Value)
                   vBase = New Vector(0, -Math.PI / 2, 0)
                   oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
                   oBCMatrix = oTransMatrix * oBCMatrix

                   NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                   oGeometry = NewSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, (DimHatDep.Value / 3))
                   oGeometry.Transform(oBCMatrix)
                   SimplePhysical.Outputs("Hat") = oGeometry
               End If

               ' With the +π/2 rotation, HatLower ends at depth HatDep × 4/3, which is where
               ' Lumenaire1 is placed.
               If CBool(DimHatDep.Value / 3 > 0) Then
                   oPlacePoint = New Vector(0, 0, -DimHatDep.Value)
                   vBase = New Vector(0, Math.PI / 2, 0)
                   oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
                   oBCMatrix = oTransMatrix * oBCMatrix

                   NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                   oGeometry = NewSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.98 / 2, (DimHatDep.Value / 3))
                   oGeometry.Transform(oBCMatrix)
                   SimplePhysical.Outputs("HatLower") = oGeometry
               End If

               'Create Hinge bar
               'Position for Lower Hinge
               oPlacePoint = New Vector(0, (DimHeadDia.Value / 2) * 0.98, -(DimHatDep.Value + (DimHatDep.Value / 3 / 4)))
               ' The lower hinges sit HatDep / 12 below the hat joint (with defaults, at z =
               ' −0.171154), with a half turn about X in addition to the ±π/2 turn about Z.
               vBase = New Vector(Math.PI, 0, Math.PI / 2)
               oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
               oBCMatrix = oTransMatrix * oBCMatrix

               NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
               ' Both outlines are closed rectangles, since the fifth point repeats the first. The
               ' wide end, at z = 0, is 0.0254 by HatDep / 6. The narrow end is 0.0254 by 0.00635,
               ' set out at (HatWid − HeadDia) / 2 + HeadDia × 0.01; with defaults that is
               ' 0.018288 + 0.002586 = 0.020874.
               oFace1P1 = New Collection(Of Position) From {New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02), New Position(-0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02), New Position(-0.0127, 0.00635 - (((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02), New Position(0.0127, 0.00635 - (((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02), New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02)}
               oFace1P2 = New Collection(Of Position) From {New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0), New Position(-0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0), New Position(-0.0127, (DimHatDep.Value / 3) / 2 / 2, 0), New Position(0.0127, (DimHatDep.Value / 3) / 2 / 2, 0), New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0)}
               ' A ruled body joins the two outlines point by point, so both lists need the same
               ' count and order.
               oGeometry = New Ruled3d(New LineString3d(oFace1P1), New LineString3d(oFace1P2), True)

               ' The constant matrix has a single 1 in each row and column and an identity last
               ' row, so it only swaps the local axes. It adds no scale or offset.
               oGeometry.Transform(oBCMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
               SimplePhysical.Outputs("HingeLower1") = oGeometry

               'Create Hinge bar
               'Position for Lower Hinge
               oPlacePoint = New Vector(0, -((DimHeadDia.Value / 2) * 0.98), -(DimHatDep.Value + (DimHatDep.Value / 3 / 4)))
               ' Mirrors the first lower hinge across the XZ plane by negating Y and the Z-angle.
               vBase = New Vector(Math.PI, 0, -Math.PI / 2)
               oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
               oBCMatrix = oTransMatrix * oBCMatrix

               NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
               oFace1P1 = New Collection(Of Position) From {New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02), New Position(-0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02), New Position(-0.0127, 0.00635 - (((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02), New Position(0.0127, 0.00635 - (((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02), New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.02)}
               oFace1P2 = New Collection(Of Position) From {New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0), New Position(-0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0), New Position(-0.0127, (DimHatDep.Value / 3) / 2 / 2, 0), New Position(0.0127, (DimHatDep.Value / 3) / 2 / 2, 0), New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0)}
               oGeometry = New Ruled3d(New LineString3d(oFace1P1), New LineString3d(oFace1P2), True)

               oGeometry.Transform(oBCMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
               SimplePhysical.Outputs("HingeLower2") = oGeometry

               'Create Hinge bar
               'Position for Upper Hinge
               oPlacePoint = New Vector(0, (DimHeadDia.Value / 2) * 0.99, -(DimHatDep.Value - (DimHatDep.Value / 3 / 4)))
               ' The upper hinges sit HatDep / 12 above the hat joint, at 99% of the head radius,
               ' without the half turn about X.
               vBase = New Vector(0, 0, Math.PI / 2)
               oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
               oBCMatrix = oTransMatrix * oBCMatrix

               NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
               ' A factor of 0.01 instead of 0.02 makes the upper bars slightly shorter than the
               ' lower ones: 0.019581 with defaults.
               oFace1P1 = New Collection(Of Position) From {New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01), New Position(-0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01), New Position(-0.0127, 0.00635 - (((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01), New Position(0.0127, 0.00635 - (((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01), New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01)}
               oFace1P2 = New Collection(Of Position) From {New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0), New Position(-0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0), New Position(-0.0127, (DimHatDep.Value / 3) / 2 / 2, 0), New Position(0.0127, (DimHatDep.Value / 3) / 2 / 2, 0), New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0)}
               oGeometry = New Ruled3d(New LineString3d(oFace1P1), New LineString3d(oFace1P2), True)

               oGeometry.Transform(oBCMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
               SimplePhysical.Outputs("HingeUpper1") = oGeometry

               'Create Hinge bar
               'Position for Upper Hinge
               oPlacePoint = New Vector(0, -((DimHeadDia.Value / 2) * 0.99), -(DimHatDep.Value - (DimHatDep.Value / 3 / 4)))
               vBase = New Vector(0, 0, -Math.PI / 2)
               oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
               oBCMatrix = oTransMatrix * oBCMatrix

               NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
               oFace1P1 = New Collection(Of Position) From {New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01), New Position(-0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01), New Position(-0.0127, 0.00635 - (((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01), New Position(0.0127, 0.00635 - (((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01), New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2) + 0, (DimHatWid.Value - (DimHeadDia.Value)) / 2 + (DimHeadDia.Value / 2) * 0.01)}
               oFace1P2 = New Collection(Of Position) From {New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0), New Position(-0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0), New Position(-0.0127, (DimHatDep.Value / 3) / 2 / 2, 0), New Position(0.0127, (DimHatDep.Value / 3) / 2 / 2, 0), New Position(0.0127, -(((DimHatDep.Value / 3) / 2) / 2), 0)}
               oGeometry = New Ruled3d(New LineString3d(oFace1P1), New LineString3d(oFace1P2), True)

               oGeometry.Transform(oBCMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
               SimplePhysical.Outputs("HingeUpper2") = oGeometry
               ' The space left for Housing is HeadDep − HatDep × (1 + 1/3 + 0.4). With defaults
               ' that is 0.386588 − 0.273846 = 0.112742, so the housing is built.
               If CBool((DimHeadDep.Value - ((DimHatDep.Value + DimHatDep.Value * (1 / 3) + (DimHatDep.Value) * 0.4))) > 0) Then
                   ' The housing starts at HatDep × 1.5333, which is where Lumenaire1 ends (4/3 +
                   ' 0.2).
                   oPlacePoint = New Vector(0, 0, -(DimHatDep.Value + DimHatDep.Value * (1 / 3) + (DimHatDep.Value) * 0.2))
                   vBase = New Vector(0, Math.PI / 2, 0)
                   oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
                   oBCMatrix = oTransMatrix * oBCMatrix

                   NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                   oGeometry = NewSymbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimHousDia.Value) / 2, (DimHeadDep.Value - ((DimHatDep.Value + DimHatDep.Value * (1 / 3) + (DimHatDep.Value) * 0.4))))
                   oGeometry.Transform(oBCMatrix)
                   SimplePhysical.Outputs("Housing") = oGeometry

               End If

               ' The LED depth equals the housing start plus the housing length, which is HeadDep
               ' − 0.2 × HatDep (0.354990 with defaults). The LED is placed even when Housing is
               ' skipped; the difference is then zero or negative, which moves the LED back toward
               ' the hat.
               oPlacePoint = New Vector(0, 0, -(DimHatDep.Value + DimHatDep.Value * (1 / 3) + (DimHatDep.Value) * 0.2 + (DimHeadDep.Value - ((DimHatDep.Value + DimHatDep.Value * (1 / 3) + (DimHatDep.Value) * 0.4)))))
               vBase = New Vector(0, Math.PI / 2, 0)
               oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
               oBCMatrix = oTransMatrix * oBCMatrix

               NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
               ' The dish radius is 40% of HeadDia (0.103429 with defaults), and both of its other
               ' sizes are HatDep × 0.2.
               oGeometry = NewSymbolGeomHelper.CreateEllipticalDish(OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value * 0.2, DimHatDep.Value * 0.2)
               oGeometry.Transform(oBCMatrix)
               SimplePhysical.Outputs("LED") = oGeometry
               ' This test also reduces to HatDep > 0. Lumenaire1 fills HatDep × 4/3 to HatDep ×
               ' 1.5333, between HatLower and Housing.
               If CBool((DimHatDep.Value * 0.2) > 0) Then
                   oPlacePoint = New Vector(0, 0, -(DimHatDep.Value * (4 / 3)))
                   vBase = New Vector(0, Math.PI / 2, 0)
                   oBCMatrix = GetTransformationMatrix(oPlacePoint, vBase)
                   oBCMatrix = oTransMatrix * oBCMatrix

                   NewSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                   oGeometry = NewSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.7 / 2, DimHatDep.Value * 0.2)
                   oGeometry.Transform(oBCMatrix)
                   SimplePhysical.Outputs("Lumenaire1") = oGeometry
               End If

           Catch ex As Exception
               ' Rethrows the exception with its stack intact, so any failure reaches the
               ' framework unchanged.
               Throw
           End Try
       End Sub


	''' <summary>
	''' only EvaluateAssembly where assembly and symbol specific custom
	''' calculations can be used for updating the assembly results
	''' </summary>
	Public Overrides Sub EvaluateAssembly()
		Try
			' This must come first, because CreateCablePort1 and EvaluateCablePort1 read
			' _equipment.
			_equipment = CType(Occurrence, Equipment)
			'Evaluate DatumPoint1
			If Not DatumPoint1.HasBeenDeletedByUser Then
				' Each output follows the same rule. It is skipped if the user deleted it, created
				' if absent, and otherwise recomputed only while the user has not taken control of
				' its behavior.
				If DatumPoint1.Output Is Nothing Then
					DatumPoint1.Output = CreateDatumPoint1()
				ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
					EvaluateDatumPoint1(DatumPoint1.Output)
				End If
				' The output can be deleted on its own only while the user controls it.
				DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
			End If
			'Evaluate CablePort1
			If Not CablePort1.HasBeenDeletedByUser Then
				' Same create-or-re-evaluate rule as DatumPoint1, applied to the cable port.
				If CablePort1.Output Is Nothing Then
					CablePort1.Output = CreateCablePort1()
				ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
					EvaluateCablePort1(CablePort1.Output)
				End If
				CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
			End If
			'Evaluate custom Weight and CG
			EvaluateWeightCG(Occurrence)
		Catch ex As Exception
			Throw
		End Try
	End Sub

	Private Function CreateCablePort1() As BusinessObject
		' Built from the equipment's part number with index 1. Positioning is done by the same
		' EvaluateCablePort1 used on later evaluations.
		Dim oCablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
		oCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
		Dim oBusinessObject As BusinessObject = oCablePort
		EvaluateCablePort1(oBusinessObject)

		Return oBusinessObject
	End Function

	Private Sub EvaluateCablePort1(ByVal oBusinessObject As BusinessObject)
		Dim oCablePort = DirectCast(oBusinessObject, CablePort)
		' The placement type is reset each time the port is evaluated.
		oCablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
               Dim oPlacePoint As New Vector(0, 0, 0)
               Dim vBase As New Vector(0, Math.PI / 2, 0)
               ' Combines the equipment placement with the local +π/2 turn about Y, the same turn
               ' used by ConeTip, HatLower and Housing.
               Dim oSymbMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oPlacePoint, vBase), Matrix4X4)
               ' A zero translation puts the port at the equipment origin. The normal is the
               ' turned local X, which is (0, 0, −1) before the equipment matrix is applied.
               oCablePort.Location = oSymbMatrix.Origin
               oCablePort.NormalVector = oSymbMatrix.XAxis
       End Sub

	Private Function CreateDatumPoint1() As BusinessObject
           Dim oPosition = New Position(0.0, 0.0, 0.0)
           ' Creates the datum shape at the local origin, then positions it through the same
           ' evaluate method that later evaluations call.
           Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), oPosition, False)
           Dim oBusinessObject As BusinessObject = datumShape
           EvaluateDatumPoint1(oBusinessObject)

           Return oBusinessObject
       End Function

	Private Sub EvaluateDatumPoint1(ByVal oBusinessObject As BusinessObject)
		Dim datumShape = DirectCast(oBusinessObject, GenericShape)
           Dim Dist_Center_Port As New Position(0, 0, 0)
           ' Keeps the datum at zero offset from its parent, re-applied on each evaluation.
           SetChildPositonRelativeToParent(datumShape, Dist_Center_Port)
	End Sub
	''' <summary>
	''' Returns Math.Atan(d) in radians, within (−π/2, π/2).
	''' </summary>
	Private Function ArcTan(ByVal d As Double) As Double
		Return Math.Atan(d)
	End Function

	''' <summary>
	''' A plain copy of a PipePortDef's end, flange, liner, schedule and size data, held in public
	''' fields.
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
               ' Only when TerminationClass is 5 are FlangeProjection and SeatingDepth taken from
               ' the definition; otherwise both are 0. The combined fields below are always
               ' copied.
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
			' The nominal size is stored as a bare number, with its unit text in NPDUnitType.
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
       ''' The body is empty, so the call at the end of EvaluateAssembly changes nothing on the
       ''' occurrence.
       ''' </summary>
       Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
       End Sub
   End Class
