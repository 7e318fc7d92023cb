' Defines a parametric equipment symbol driven by a catalog part and eight length inputs.
' ConstructOutputs turns those lengths into Physical-aspect solids: rectangular arm prisms, up to
' four cylinders, four ruled hinge plates and an elliptical dish. Each solid is placed by a 4x4
' matrix from GetTransformationMatrix, mostly combined with a pole offset matrix. EvaluateAssembly
' then creates or refreshes two assembly outputs: a datum shape pinned at the parent origin, and a
' cable port whose location and normal come from the equipment matrix combined with the same
' matrix builder. _equipment is the state the two paths share, so EvaluateAssembly assigns it
' before any cable port method reads it.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' VMVLStanchionL:  Defines the class.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs(),
SymbolVersion("1.0.0.0")>
Public Class VMVLStanchionL : Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Private Members"
    ''' <summary>
    ''' Holds Occurrence cast to Equipment; it is Nothing until EvaluateAssembly runs, and
    ''' CreateCablePort1 and EvaluateCablePort1 dereference it for the part number and the placement
    ''' matrix.
    ''' </summary>
    Dim _equipment As Equipment
#End Region

#Region "Definition of Inputs"

    ''' <summary>
    ''' Input index 1 is the catalog part, and the length inputs follow as indices 2 to 9; each
    ''' InputDouble attribute carries its index, name, description and default value.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Sets the Y extent of both the Arm and ArmLower cross-sections, which are rectangles running
    ''' from -DimArmWid/2 to +DimArmWid/2.
    ''' </summary>
    <InputDouble(2, "DimArmWid", "Arm Width", 0.088646)>
    Public DimArmWid As InputDouble

    ''' <summary>
    ''' Drives most of the vertical layout: arm height, the pole offset of DimHatDep/3, hat and
    ''' lower-hat lengths, hinge spans, and the housing, lumenaire and LED offsets. If it is zero or
    ''' below, Hat, HatLower and Lumenaire1 are skipped.
    ''' </summary>
    <InputDouble(3, "DimHatDep", "Hat Depth", 0.051816)>
    Public DimHatDep As InputDouble

    ''' <summary>
    ''' Enters the geometry only through the hinge plate offset (DimHatWid - DimHeadDia)/2, which is
    ''' 0.018288 with the defaults.
    ''' </summary>
    <InputDouble(4, "DimHatWid", "Hat Width", 0.295148)>
    Public DimHatWid As InputDouble

    ''' <summary>
    ''' The housing length is DimHeadDep - 2.5*DimHatDep, so with the defaults it is 0.249936 -
    ''' 0.12954 = 0.120396; when that is zero or less, no Housing is output.
    ''' </summary>
    <InputDouble(5, "DimHeadDep", "Head Depth", 0.249936)>
    Public DimHeadDep As InputDouble

    ''' <summary>
    ''' Sets the hat radius (DimHeadDia/2) and scales the HatLower, Lumenaire1 and LED radii and the
    ''' hinge radial positions by 0.98, 0.9, 0.8 and 0.98 or 0.99.
    ''' </summary>
    <InputDouble(6, "DimHeadDia", "Head Diameter", 0.258572)>
    Public DimHeadDia As InputDouble

    ''' <summary>
    ''' Used only as the Housing cylinder diameter.
    ''' </summary>
    <InputDouble(7, "DimHousDia", "Housing Diameter", 0.381254)>
    Public DimHousDia As InputDouble

    <InputDouble(8, "DimLFLen", "Light Fixture Length", 0.468884)>
    Public DimLFLen As InputDouble


    ''' <summary>
    ''' Gives the X offset of the pole frame, and together with 0.030607 it gives the length of the
    ''' main arm prism.
    ''' </summary>
    <InputDouble(9, "DimHToPole", "Head to Pole Center", 0.24765)>
    Public DimHToPole As InputDouble


#End Region

#Region "Definition of Outputs"

    ''' <summary>
    ''' The Create and Evaluate methods for this output are chosen in EvaluateAssembly according to
    ''' whether the output exists and whether the user controls it.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"),
    CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.V_Inactive)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Follows the same create-or-evaluate pattern as DatumPoint1 in EvaluateAssembly.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"),
    CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.V_Impotent)>
    Public CablePort1 As AssemblyOutput

#End Region

#Region "Aspect-Specific Graphic Definitions"

    '=====================================================================================================================================
    '   Definition of physical aspect.
    '=====================================================================================================================================
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition


#End Region
    '
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)

        ' Half-angle sines and cosines of the X, Y and Z Euler angles (radians) are the inputs to
        ' a unit quaternion.
        Dim s2 As Double = System.Math.Sin(eulerAngles.Y / 2.0)
        Dim c2 As Double = System.Math.Cos(eulerAngles.Y / 2.0)
        Dim s3 As Double = System.Math.Sin(eulerAngles.Z / 2.0)
        Dim c3 As Double = System.Math.Cos(eulerAngles.Z / 2.0)
        Dim s1 As Double = System.Math.Sin(eulerAngles.X / 2.0)
        Dim c1 As Double = System.Math.Cos(eulerAngles.X / 2.0)

        ' These two products are shared by the x and w components below.
        Dim xy As Double = c2 * c3
        Dim yz As Double = s2 * s3

        ' Quaternion components for rotations about X, then Y, then Z. Zero angles give x = y = z
        ' = 0 and w = 1, so the rotation block becomes identity; every call that passes a zero
        ' angle vector therefore gets a pure translation.
        Dim x As Double = s1 * xy - c1 * yz
        Dim y As Double = c1 * s2 * c3 + s1 * c2 * s3
        Dim z As Double = c1 * c2 * s3 - s1 * s2 * c3
        Dim w As Double = c1 * xy + s1 * yz
        'Flat matrix
        Dim oMatrix As New Matrix4X4()
        'First row
        oMatrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        ' The first row, traced for angles (0, π/2, 0): s2 = c2 ≈ 0.7071, s1 = s3 = 0 and c1 = c3
        ' = 1. That gives x = z = 0 and y = w ≈ 0.7071, so the three rows come out as (0,0,-1),
        ' (0,1,0) and (1,0,0).
        oMatrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        oMatrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        ' Indices 3, 7, 11 and 15 hold 0, 0, 0, 1, which keeps the matrix affine.
        oMatrix.SetIndexValue(3, 0.0)
        '
        'Second row
        oMatrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        oMatrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        oMatrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        oMatrix.SetIndexValue(7, 0.0)
        '
        'third row
        oMatrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        oMatrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        oMatrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        oMatrix.SetIndexValue(11, 0.0)
        '
        'last row with position
        oMatrix.SetIndexValue(12, translation.X)
        ' The translation is written into the bottom row (indices 12 to 14), so the matrix is
        ' filled row by row with the position last.
        oMatrix.SetIndexValue(13, translation.Y)
        oMatrix.SetIndexValue(14, translation.Z)
        oMatrix.SetIndexValue(15, 1.0)

        ' The function has no As clause, so it returns Object; ConstructOutputs assigns the result
        ' to Matrix4X4 variables, and EvaluateCablePort1 converts it with CType.
        Return oMatrix

    End Function


    '
    '-------------------------------------------------------------------------------------------------------------------------------------------
    ' Put the logic to construct your graphic.
    '-------------------------------------------------------------------------------------------------------------------------------------------
    Protected Overrides Sub ConstructOutputs()

        ' Each shape is built in local coordinates and then moved by a single Transform call. The
        ' head pieces combine their own matrix with oPoleTransformMatrix, which offsets them by
        ' (DimHToPole, 0, DimHatDep/3).
        Dim oSymbolHelper As SymbolGeometryHelper
        Dim oVector As Vector
        Dim oVector1 As Vector
        Dim ctl_pt As ControlPoint
        Dim oGeometry As Geometry3d
        Dim oPNozl As BusinessObject
        Dim oPosList As List(Of Position)
        ' Throw inside the Catch rethrows the same exception with its stack intact, so failures
        ' still reach the caller.
        Try
            oSymbolHelper = New SymbolGeometryHelper
            Dim oPosLS As Collection(Of Position)
            Dim oPosVertices As Collection(Of Position)
            Dim oTransformMatrix As New Matrix4X4()
            Dim oPoleTransformMatrix As New Matrix4X4()
            '
            ' Construct outputs
            '
            'MAIN ARM
            '
            If (DimHToPole.Value + 0.030607 > 0) Then
                ' This block runs only when the extrusion length DimHToPole + 0.030607 is
                ' positive. The translation shifts the arm -0.030607 in X and up DimHatDep*5/6;
                ' with the default 0.051816 that is 0.04318, so the arm spans z from 0.017272 to
                ' 0.069088.
                oVector = New Vector(-0.030607, 0, DimHatDep.Value / 2 + (DimHatDep.Value / 3))
                oVector1 = New Vector(0, 0, 0)
                oTransformMatrix = GetTransformationMatrix(oVector, oVector1)

                ' Resets the helper's active matrix before each shape, so placement comes from the
                ' explicit Transform that follows.
                oSymbolHelper.SetActiveMatrix(New Matrix4X4())
                'arm -y+
                oPosLS = New Collection(Of Position)
                With oPosLS
                    ' This rectangle lies in the YZ plane at X = 0, and its fifth point repeats
                    ' the first to close the outline.
                    .Add(New Position(0, -DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                    .Add(New Position(0, DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                    .Add(New Position(0, DimArmWid.Value / 2, DimHatDep.Value / 2, False))
                    .Add(New Position(0, -DimArmWid.Value / 2, DimHatDep.Value / 2, False))
                    .Add(New Position(0, -DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                End With
                ' Extruded along +X by DimHToPole + 0.030607 (0.278257 with the defaults); after
                ' the shift the arm runs from x = -0.030607 to x = DimHToPole.
                oGeometry = New Projection3d(New LineString3d(oPosLS), New Vector(1, 0, 0), DimHToPole.Value + 0.030607, True)
                oGeometry.Transform(oTransformMatrix)
                SimplePhysical.Outputs("Arm") = oGeometry
            End If

            ' ArmLower is one third of the arm's height and is centred at DimHatDep/6, so with the
            ' defaults it fills z 0 to 0.017272, directly under the main arm's lower face.
            oVector = New Vector(-0.030607, 0, DimHatDep.Value / 3 / 2)
            oVector1 = New Vector(0, 0, 0)
            oTransformMatrix = GetTransformationMatrix(oVector, oVector1)

            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            'arm -y+
            oPosLS = New Collection(Of Position)
            With oPosLS
                .Add(New Position(0, -DimArmWid.Value / 2, -(DimHatDep.Value / 3) / 2, False))
                .Add(New Position(0, DimArmWid.Value / 2, -(DimHatDep.Value / 3) / 2, False))
                .Add(New Position(0, DimArmWid.Value / 2, DimHatDep.Value / 3 / 2, False))
                .Add(New Position(0, -DimArmWid.Value / 2, DimHatDep.Value / 3 / 2, False))
                .Add(New Position(0, -DimArmWid.Value / 2, -(DimHatDep.Value / 3) / 2, False))
            End With
            ' The fixed length 0.061214 together with the -0.030607 shift centres this block on x
            ' = 0; no guard is needed here because the length is a positive constant.
            oGeometry = New Projection3d(New LineString3d(oPosLS), New Vector(1, 0, 0), 0.030607 * 2, True)
            oGeometry.Transform(oTransformMatrix)
            SimplePhysical.Outputs("ArmLower") = oGeometry

            '
            'other symbols
            '
            oVector = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            ' Zero angles make this a pure translation to the pole point, and the head pieces
            ' below are combined with it.
            oVector1 = New Vector(0, 0, 0)
            oPoleTransformMatrix = GetTransformationMatrix(oVector, oVector1)
            ' A zero or negative DimHatDep would give a cylinder of non-positive length, so Hat is
            ' skipped in that case.
            If (DimHatDep.Value > 0) Then

                ' The rotation of π/2 about Y (traced in GetTransformationMatrix) turns the
                ' cylinder, and the hat is raised by DimHatDep inside the pole frame.
                oVector = New Vector(0, 0, DimHatDep.Value)
                oVector1 = New Vector(0, Math.PI / 2, 0)
                oTransformMatrix = GetTransformationMatrix(oVector, oVector1)
                ' The per-shape matrix is combined with the pole offset, so the pieces move
                ' together when DimHToPole or DimHatDep changes.
                oTransformMatrix = oPoleTransformMatrix * oTransformMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4())
                '
                'Hat Symbol
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, DimHatDep.Value)
                oGeometry.Transform(oTransformMatrix)
                SimplePhysical.Outputs("Hat") = oGeometry
            End If
            ' Because 0.8 is positive, this test is equivalent to DimHatDep > 0.
            If (DimHatDep.Value * 0.8 > 0) Then
                oVector = New Vector(0, 0, 0)
                oVector1 = New Vector(0, Math.PI / 2, 0)
                oTransformMatrix = GetTransformationMatrix(oVector, oVector1)
                oTransformMatrix = oPoleTransformMatrix * oTransformMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4())
                ' HatLower sits at the pole point with no local offset; its radius is 98% of the
                ' hat radius and its length is 0.8*DimHatDep (0.0414528 with the defaults).
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.98 / 2, DimHatDep.Value * 0.8)
                oGeometry.Transform(oTransformMatrix)
                SimplePhysical.Outputs("HatLower") = oGeometry
            End If

            ' Places HingeLower1 at y = +0.98*DimHeadDia/2 (0.12670028 with the defaults) and z =
            ' -DimHatDep/4, with angles (π, 0, π/2); HingeLower2 mirrors it using negative y and
            ' -π/2.
            oVector = New Vector(0, DimHeadDia.Value / 2 * 0.98, -DimHatDep.Value / 4)
            oVector1 = New Vector(Math.PI, 0, Math.PI / 2)
            oTransformMatrix = GetTransformationMatrix(oVector, oVector1)
            oTransformMatrix = oPoleTransformMatrix * oTransformMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            oPosVertices = New Collection(Of Position)
            ' The outer outline sits at a third coordinate of (DimHatWid - DimHeadDia)/2 plus 2%
            ' of the head radius, which is 0.018288 + 0.00258572 = 0.02087372 with the defaults.
            ' It is 0.0254 wide in X and 0.00635 tall in Y, starting at -DimHatDep/4.
            oPosVertices.Add(New Position(0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosVertices.Add(New Position(-0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosVertices.Add(New Position(-0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosVertices.Add(New Position(0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosVertices.Add(New Position(0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosLS = New Collection(Of Position)
            ' The inner outline lies at third coordinate 0 and spans ±DimHatDep/4 in Y, so the
            ' plate widens from a 0.00635 strip to the full quarter-depth span.
            With oPosLS
                .Add(New Position(0.0127, -DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(-0.0127, -DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(0.0127, -DimHatDep.Value / 2 / 2, 0))
            End With

            ' The ruled surface joins the two closed five-point outlines. Both are listed in the
            ' same corner order, so their matching edges line up.
            oGeometry = New Ruled3d(New LineString3d(oPosVertices), New LineString3d(oPosLS), True)
            ' The fixed matrix has rows (0,1,0), (0,0,1) and (1,0,0), a cyclic swap of axes; it is
            ' combined with the placement matrix identically for all four hinges.
            oGeometry.Transform(oTransformMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower1") = oGeometry

            ' Mirror image of HingeLower1 across the XZ plane.
            oVector = New Vector(0, -(DimHeadDia.Value / 2) * 0.98, -DimHatDep.Value / 4)
            oVector1 = New Vector(Math.PI, 0, -Math.PI / 2)
            oTransformMatrix = GetTransformationMatrix(oVector, oVector1)
            oTransformMatrix = oPoleTransformMatrix * oTransformMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            oPosVertices = New Collection(Of Position)
            oPosVertices.Add(New Position(0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosVertices.Add(New Position(-0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosVertices.Add(New Position(-0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosVertices.Add(New Position(0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosVertices.Add(New Position(0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.02))
            oPosLS = New Collection(Of Position)
            With oPosLS
                .Add(New Position(0.0127, -DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(-0.0127, -DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(0.0127, -DimHatDep.Value / 2 / 2, 0))
            End With

            oGeometry = New Ruled3d(New LineString3d(oPosVertices), New LineString3d(oPosLS), True)
            oGeometry.Transform(oTransformMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower2") = oGeometry
            '
            oVector = New Vector(0, DimHeadDia.Value / 2 * 0.99, DimHatDep.Value / 4)
            ' The upper hinges sit at z = +DimHatDep/4 with a radius factor of 0.99, and their
            ' angles have no X half-turn, unlike the lower pair.
            oVector1 = New Vector(0, 0, Math.PI / 2)
            oTransformMatrix = GetTransformationMatrix(oVector, oVector1)
            oTransformMatrix = oPoleTransformMatrix * oTransformMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            oPosVertices = New Collection(Of Position)
            ' The upper outline uses 1% of the head radius instead of 2%, which gives 0.018288 +
            ' 0.00129286 = 0.01958086 with the defaults.
            oPosVertices.Add(New Position(0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosVertices.Add(New Position(-0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosVertices.Add(New Position(-0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosVertices.Add(New Position(0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosVertices.Add(New Position(0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosLS = New Collection(Of Position)
            With oPosLS
                .Add(New Position(0.0127, -DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(-0.0127, -DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(0.0127, -DimHatDep.Value / 2 / 2, 0))
            End With

            oGeometry = New Ruled3d(New LineString3d(oPosVertices), New LineString3d(oPosLS), True)
            oGeometry.Transform(oTransformMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper1") = oGeometry

            ' Mirror image of HingeUpper1 across the XZ plane.
            oVector = New Vector(0, -(DimHeadDia.Value / 2) * 0.99, DimHatDep.Value / 4)
            oVector1 = New Vector(0, 0, -Math.PI / 2)
            oTransformMatrix = GetTransformationMatrix(oVector, oVector1)
            oTransformMatrix = oPoleTransformMatrix * oTransformMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            oPosVertices = New Collection(Of Position)
            oPosVertices.Add(New Position(0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosVertices.Add(New Position(-0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosVertices.Add(New Position(-0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosVertices.Add(New Position(0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosVertices.Add(New Position(0.0127, (-DimHatDep.Value / 2 / 2) + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + (DimHeadDia.Value / 2) * 0.01))
            oPosLS = New Collection(Of Position)
            With oPosLS
                .Add(New Position(0.0127, -DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(-0.0127, -DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(-0.0127, DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(0.0127, DimHatDep.Value / 2 / 2, 0))
                .Add(New Position(0.0127, -DimHatDep.Value / 2 / 2, 0))
            End With

            oGeometry = New Ruled3d(New LineString3d(oPosVertices), New LineString3d(oPosLS), True)
            oGeometry.Transform(oTransformMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper2") = oGeometry


            If (DimHeadDep.Value - DimHatDep.Value * 2.5 > 0) Then

                ' The housing starts below the hat at -0.8*DimHatDep (-0.0414528), the same
                ' distance as the HatLower length, and only exists when DimHeadDep exceeds
                ' 2.5*DimHatDep.
                oVector = New Vector(0, 0, -(DimHatDep.Value * 0.8))
                oVector1 = New Vector(0, Math.PI / 2, 0)
                oTransformMatrix = GetTransformationMatrix(oVector, oVector1)
                oTransformMatrix = oPoleTransformMatrix * oTransformMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4())
                'Housing Symbol
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimHousDia.Value / 2, DimHeadDep.Value - DimHatDep.Value * (2.5))
                oGeometry.Transform(oTransformMatrix)
                SimplePhysical.Outputs("Housing") = oGeometry
            End If

            ' The LED offset equals housing offset + housing length + lumenaire length: 0.0414528
            ' + 0.120396 + 0.0103632 = 0.172212 with the defaults. There is no guard, so the LED
            ' dish is produced for any input.
            oVector = New Vector(0, 0, -(DimHeadDep.Value - DimHatDep.Value * (1.5)))
            oVector1 = New Vector(0, Math.PI / 2, 0)
            oTransformMatrix = GetTransformationMatrix(oVector, oVector1)
            oTransformMatrix = oPoleTransformMatrix * oTransformMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            'LED Symbol
            oGeometry = oSymbolHelper.CreateEllipticalDish(OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value / 2, DimHatDep.Value / 2)
            oGeometry.Transform(oTransformMatrix)
            SimplePhysical.Outputs("LED") = oGeometry

            ' Because 0.2 is positive, this test is equivalent to DimHatDep > 0.
            If (DimHatDep.Value * 0.2 > 0) Then

                ' This offset is the housing's offset plus the housing's length, 0.0414528 +
                ' 0.120396 = 0.1618488 with the defaults, and the LED offset builds on it.
                oVector = New Vector(0, 0, -(DimHeadDep.Value - DimHatDep.Value * (2.5) + DimHatDep.Value * (0.8)))
                oVector1 = New Vector(0, Math.PI / 2, 0)
                oTransformMatrix = GetTransformationMatrix(oVector, oVector1)
                oTransformMatrix = oPoleTransformMatrix * oTransformMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4())
                'Lumenaire1 Symbol
                oGeometry = oSymbolHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.9 / 2, DimHatDep.Value * 0.2)
                oGeometry.Transform(oTransformMatrix)
                SimplePhysical.Outputs("Lumenaire1") = oGeometry
            End If
            'Pole to Pole Center
            oVector = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            oVector1 = New Vector(0, 0, 0)
            oPoleTransformMatrix = GetTransformationMatrix(oVector, oVector1)
            '

            oVector = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            oVector1 = New Vector(0, 0, 0)
            oPoleTransformMatrix = GetTransformationMatrix(oVector, oVector1)
            '
            oVector = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            oVector1 = New Vector(0, 0, 0)
            oPoleTransformMatrix = GetTransformationMatrix(oVector, oVector1)

            oVector = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            oVector1 = New Vector(0, 0, 0)
            oPoleTransformMatrix = GetTransformationMatrix(oVector, oVector1)

            oVector = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            oVector1 = New Vector(0, 0, 0)
            oPoleTransformMatrix = GetTransformationMatrix(oVector, oVector1)

            oVector = New Vector(DimHToPole.Value, 0, DimHatDep.Value / 3)
            oVector1 = New Vector(0, 0, 0)
            oPoleTransformMatrix = GetTransformationMatrix(oVector, oVector1)

        Catch ex As Exception
            Throw
        End Try

    End Sub
    '-------------------------------------------------------------------------------------------------------------------------------------------
    ' Use the Evaluate function to customize the behavior of your outputs.
    '-------------------------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub EvaluateAssembly()

        ' _equipment is assigned first because CreateCablePort1 and EvaluateCablePort1 read its
        ' part number and matrix.
        Try

            'Setting the Parent class's _occurrence to the memeber class. 
            _equipment = CType(Occurrence, Equipment)
            '
            ' Evaluate Datum Shape Code
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' Creates the datum when none exists; otherwise it re-evaluates it unless the user
                ' has taken control, so user-controlled edits are not overwritten. The
                ' CanDeleteIndependently flag then mirrors that control state.
                If DatumPoint1.Output Is Nothing Then

                    DatumPoint1.Output = CreateDatumPoint1()

                ElseIf IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                '
                'set flag if baseclass cant delete independently
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            '
            ' Evaluate generic nozzle.
            If CablePort1.HasBeenDeletedByUser = False Then
                ' The same three-way pattern as the datum: create if missing, re-evaluate if not
                ' user-controlled, then set CanDeleteIndependently.
                If CablePort1.Output Is Nothing Then
                    '
                    CablePort1.Output = CreateCablePort1()

                ElseIf IsBehaviorControlledByUser(CablePort1.Output) = False Then
                    ' Re-evaluation recomputes the location and normal from the current
                    ' _equipment.Matrix, so the port follows the equipment on each evaluation.
                    EvaluateCablePort1(CablePort1.Output)
                End If
                '
                'set flag if base class cant delete independently.
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)

            End If
            '
            EvaluateWeightCG(MyBase.Occurrence)

        Catch ex As Exception

            Throw

        End Try

    End Sub

    ''' <summary>
    ''' Builds a cable port numbered 1 from the equipment's part number and owned by _equipment. It
    ''' raises NullReferenceException if _equipment has not been set by EvaluateAssembly.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject

        ' Create generic port
        Dim port As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        ' Set output as the cable port reference geometry.
        port.PortConstraint.ReferenceGeometry = CablePort1.Output

        ' Widened to BusinessObject so the shared Evaluate method and the output slot can take it.
        Dim oBo As BusinessObject = port

        ' Evaluate methods are used to set attributes, so you have to call them after 
        ' your creation method. To have clearer code, create another method named 
        ' EvaluatePort.
        EvaluateCablePort1(oBo)

        Return oBo

    End Function

    ''' <summary>
    ''' Recomputes the placement type, location and normal; it is called both right after creation
    ''' and on later evaluations.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)

        ' The implicit narrowing conversion throws InvalidCastException if the object is not a
        ' CablePort.
        Dim port As CablePort = businessObject

        port.PortConstraint.PortPlacementType = PortPlacementType.Other

        '
        'Location:
        Dim oVecLocalOrigin2 As New Vector(0, 0, 0)
        ' Zero origin with a rotation of π/2 about Y; by the trace in GetTransformationMatrix, its
        ' rotation rows are (0,0,-1), (0,1,0) and (1,0,0).
        Dim oVecEulerAngles2 As New Vector(0, (Math.PI / 2), 0)
        ' CType is needed because GetTransformationMatrix returns Object; the local rotation is
        ' combined with the equipment's matrix.
        Dim oTransformMatrix2 As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oVecLocalOrigin2, oVecEulerAngles2), Matrix4X4)

        ' The combined matrix supplies both the port's location (Origin) and its normal (XAxis),
        ' so both follow the equipment's placement.
        port.Location = oTransformMatrix2.Origin


        '
        'Vector normal:
        port.NormalVector = oTransformMatrix2.XAxis

    End Sub

    ''' <summary>
    ''' Creates a datum shape named DatumPoint1 in the reference geometry aspect at the local
    ''' origin, then runs the shared Evaluate step on it.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject

        Dim position As New Position(0, 0, 0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.Unknown, position, False)

        Dim oBo As BusinessObject = shape

        EvaluateDatumPoint1(oBo)

        Return oBo

    End Function

    ''' <summary>
    ''' Re-pins the shape to the parent's origin on every evaluation, so the datum does not drift
    ''' from (0, 0, 0) relative to the equipment.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        Dim shape As GenericShape = businessObject

        Dim position As New Position(0, 0, 0)
        SetChildPositonRelativeToParent(shape, position)

    End Sub

    ''' <summary>
    ''' Returns the arctangent in radians, within the open range -π/2 to π/2.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function

#Region "ICustomWeightCG Members"

    ''' <summary>
    ''' The body is empty, so calling it from EvaluateAssembly leaves weight and centre of gravity
    ''' untouched by this class.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region

#Region "Class Helper"
    '    
    '=====================================================================================================================================
    '   This is a helper class used to store live port information from the Port Assembly.
    '=====================================================================================================================================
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
        ''' Copies each value out of the pipe port definition, except FlangeProjection and
        ''' SeatingDepth, which depend on the termination class.
        ''' </summary>
        Public Sub New(pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth receive values only when TerminationClass is 5 and
            ' are zero otherwise, while FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are copied regardless.
            If (pipePortDef.TerminationClass = 5) Then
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
            ' The nominal size and its units come from the same NPD object and are stored as
            ' separate fields.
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

End Class
