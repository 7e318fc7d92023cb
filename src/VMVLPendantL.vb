' Builds an equipment symbol from five length inputs. ConstructOutputs draws cylinders, four ruled
' hinge surfaces and an elliptical dish into the physical aspect, placing each with a matrix from
' GetTransformationMatrix combined with a shared base offset of minus the hat depth along Z.
' EvaluateAssembly runs separately: it caches the occurrence as Equipment in _equipment, then
' creates or re-evaluates a datum point and a cable port, whose helpers read that cached field.
' Outputs the user deleted are left alone, and existing ones the user controls are not
' re-evaluated. PipingPort copies pipe-port catalog values into plain fields, and the weight and
' CG hook has an empty body.
Option Explicit On
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle


<Ingr.SP3D.Common.Middle.CacheOption(CType(4, Ingr.SP3D.Common.Middle.CacheOptionType)),
 VariableOutputs(),
 SymbolVersion("1.0.0.0")>
Public Class VMVLPendantL
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG


    ''' <summary>
    ''' _equipment is set only in EvaluateAssembly; CreateCablePort1 and EvaluateCablePort1 read it,
    ''' so they depend on EvaluateAssembly having run first on the same object.
    ''' </summary>
    Private _equipment As Equipment

    '''<summary>
    '''Catalog Part Input.
    '''</summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Hat depth drives most vertical sizes: the base offset, the hat and lumenaire thicknesses,
    ''' the hinge profile heights and the housing length all scale with it, and a value of zero or
    ''' less drops the Hat, HatLower and Lumenaire1 outputs.
    ''' </summary>
    <InputDouble(2, "DimHatDep", "Hat Depth", 0.051562)>
    Public DimHatDep As InputDouble
    ''' <summary>
    ''' Hat width only sets how far the hinge profiles stand out: their offset is (DimHatWid -
    ''' DimHeadDia) / 2 plus a small share of the head radius, 0.018288 before that share with the
    ''' defaults.
    ''' </summary>
    <InputDouble(3, "DimHatWid", "Hat Width", 0.295148)>
    Public DimHatWid As InputDouble
    ''' <summary>
    ''' Head depth sets how deep the dish sits and, after subtracting 8/3 of the hat depth, the
    ''' housing length; with the defaults that length is 0.247396 - 0.137499 = 0.109897.
    ''' </summary>
    <InputDouble(4, "DimHeadDep", "Head Depth", 0.247396)>
    Public DimHeadDep As InputDouble
    ''' <summary>
    ''' Head diameter sizes the hat (full radius), HatLower (98 percent), the lumenaire (90 percent)
    ''' and the dish (80 percent), and sets where the hinges sit along Y.
    ''' </summary>
    <InputDouble(5, "DimHeadDia", "Head Diameter", 0.258572)>
    Public DimHeadDia As InputDouble
    ''' <summary>
    ''' Housing diameter is read only for the housing cylinder, whose radius is half of it, 0.190627
    ''' with the default.
    ''' </summary>
    <InputDouble(6, "DimHousDia", "Housing Diameter", 0.381254)>
    Public DimHousDia As InputDouble

    ''' <summary>
    ''' DatumPoint1 and CablePort1 are created and kept current by EvaluateAssembly, not by
    ''' ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"),
     CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput


    ''' <summary>
    ''' ConstructOutputs stores every shape here by name; Hat, HatLower, Housing and Lumenaire1 are
    ''' set only when their length guards pass, the other shapes always.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))>
    Public SimplePhysical As AspectDefinition


    ''' <summary>
    ''' Builds a 4x4 placement from a translation and three Euler angles in radians by first forming
    ''' a quaternion from the half angles, then expanding it into rotation terms; indices 0-2, 4-6
    ''' and 8-10 hold the rotation, 12-14 the translation, and 3, 7, 11, 15 the fixed 0, 0, 0, 1. No
    ''' return type is declared, so callers assign or cast the result to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        '''<summary>
        '''This function provides a Matrix that has been converted from Euler Angles.
        '''</summary>
        '''<param name="translation"> Vector of Translations</param>
        '''<param name="eulerAngles"> Vector of Angles</param>

        Dim sY As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cY As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sZ As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cZ As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sX As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cX As Double = System.Math.Cos(eulerAngles.X / 2)

        ' With all angles zero every sine is 0 and every cosine 1, so qw = 1 and qx = qy = qz = 0,
        ' which gives the identity rotation and leaves only the translation.
        Dim xx As Double = cY * cZ
        Dim xy As Double = sY * sZ
        Dim qx As Double = sX * xx - cX * xy
        Dim qy As Double = cX * sY * cZ + sX * cY * sZ
        Dim qz As Double = cX * cY * sZ - sX * sY * cZ
        Dim qw As Double = cX * xx + sX * xy

        'Converting the Quaternions to a Matrix:
        Dim matrix As New Matrix4X4
        ' For angles (0, pi/2, 0): sY = cY = 0.7071 and sZ = sX = 0, so q = (0, 0.7071, 0, 0.7071)
        ' and the rotation groups come out as (0, 0, -1), (0, 1, 0), (1, 0, 0), a quarter turn
        ' about Y, which most outputs below use.
        matrix.SetIndexValue(0, (qw * qw) + (qx * qx) - (qy * qy) - (qz * qz))
        matrix.SetIndexValue(1, (2 * qx * qy) + (2 * qw * qz))
        matrix.SetIndexValue(2, (2 * qx * qz) - (2 * qw * qy))
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, (2 * qx * qy) - (2 * qw * qz))
        matrix.SetIndexValue(5, (qw * qw) - (qx * qx) + (qy * qy) - (qz * qz))
        matrix.SetIndexValue(6, (2 * qy * qz) + (2 * qw * qx))
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, (2 * qx * qz) + (2 * qw * qy))
        matrix.SetIndexValue(9, (2 * qy * qz) - (2 * qw * qx))
        matrix.SetIndexValue(10, (qw * qw) - (qx * qx) - (qy * qy) + (qz * qz))
        matrix.SetIndexValue(11, 0)
        ' The translation sits in its own group of four, apart from the rotation terms, so an
        ' angle change never alters the offset.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)
        Return matrix
    End Function

    ''' <summary>
    ''' Builds every physical shape in one frame: base shifts everything along Z by minus the hat
    ''' depth, and each shape gets a local placement that is combined with base before Transform is
    ''' applied, so changing base moves all shapes together.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        Try


            ' One geometry helper creates all cylinders and the dish; its active matrix is reset
            ' before each shape.
            Dim CylHelper As Services.SymbolGeometryHelper
            CylHelper = New Services.SymbolGeometryHelper

            Dim cylGeom As Geometry3d

            'declarations section
            Dim translation As Vector
            Dim eulerangle As Vector

            Dim base As New Matrix4X4
            Dim newMatrix As New Matrix4X4


            ' base is only a translation of -DimHatDep along Z, -0.051562 with the defaults, with
            ' no rotation.
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            base = GetTransformationMatrix(translation, eulerangle)

            'Creating the Hat (Cylinder)

            'Flat Cylinder to hold Ruled3d Hinge
            If DimHatDep.Value > 0 Then
                ' The hat gets a local offset of +DimHatDep along Z and the quarter turn about Y
                ' before being combined with base.
                translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, (DimHatDep.Value))
                eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
                newMatrix = GetTransformationMatrix(translation, eulerangle)
                newMatrix = base * newMatrix
                ' Resetting the active matrix to a new Matrix4X4 keeps the helper from carrying
                ' the previous shape's placement; the real placement comes from Transform
                ' afterwards.
                CylHelper.SetActiveMatrix(New Matrix4X4)
                ' Radius is half the head diameter and length the hat depth, 0.129286 by 0.051562
                ' with the defaults; the DimHatDep > 0 guard keeps a zero or negative length from
                ' reaching CreateCylinder.
                cylGeom = CylHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, DimHatDep.Value)
                cylGeom.Transform(newMatrix)
                SimplePhysical.Outputs("Hat") = cylGeom

            End If

            'Flat Cylinder to hold Ruled3d Hinge
            If DimHatDep.Value > 0 Then
                translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
                eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
                newMatrix = GetTransformationMatrix(translation, eulerangle)
                newMatrix = base * newMatrix
                CylHelper.SetActiveMatrix(New Matrix4X4)
                ' HatLower has no local offset, so only base and the quarter turn place it, and
                ' its radius is 2 percent smaller than the hat's: 0.258572 * 0.98 / 2 = 0.12670
                ' with the defaults.
                cylGeom = CylHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.98 / 2, DimHatDep.Value)
                cylGeom.Transform(newMatrix)
                SimplePhysical.Outputs("HatLower") = cylGeom
            End If

            'Flat Cylinder to hold Ruled3d Hinge
            Dim MainLine As Boolean = True
            ' First of four hinge surfaces; the lower pair sits at plus or minus 98 percent of the
            ' head radius along Y and a quarter of the hat depth below zero in Z, with a half turn
            ' about X and a Z angle whose sign follows the Y side.
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, DimHeadDia.Value / 2 * 0.98, -DimHatDep.Value / 4)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(Math.PI, 0.0, Math.PI / 2)
            newMatrix = GetTransformationMatrix(translation, eulerangle)
            newMatrix = base * newMatrix
            CylHelper.SetActiveMatrix(New Matrix4X4)
            ' box is a closed rectangle, its fifth point repeating the first: X from -0.0127 to
            ' 0.0127, Y from -DimHatDep/4 to 0.00635 - DimHatDep/4, all at one Z. With the
            ' defaults that is Y -0.01289 to -0.00654 at Z = 0.018288 + 0.002586 = 0.020874.
            Dim box As New Collections.ObjectModel.Collection(Of Position)
            box.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            box.Add(New Position(-0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            box.Add(New Position(-0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            box.Add(New Position(0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            box.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))


            ' box2 is a matching closed rectangle in the Z = 0 plane, as wide in X but spanning
            ' -DimHatDep/4 to +DimHatDep/4 in Y, 0.02578 tall with the defaults, so the surface
            ' runs from a thin strip at box's Z to a taller rectangle.
            Dim box2 As New Collections.ObjectModel.Collection(Of Position)
            box2.Add(New Position(0.0127, (-(DimHatDep.Value / 2)) / 2, 0.0))
            box2.Add(New Position(-0.0127, ((-(DimHatDep.Value / 2)) / 2), 0.0))
            box2.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            box2.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            box2.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2), 0.0))
            ' Both profiles have five points in the same corner order, closing on the first point;
            ' keep them in step when editing either one.
            Dim HingeGeometry As Geometry3d = New Ruled3d(New LineString3d(box), New LineString3d(box2), True)
            ' The extra matrix has a single 1 in each row and column, so it only permutes the X, Y
            ' and Z axes of the profiles; it is combined with the hinge placement in the same
            ' call.
            HingeGeometry.Transform(newMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower1") = HingeGeometry
            'Flat Cylinder to hold Ruled3d Hinge
            Dim MainLine2 As Boolean = True
            ' Mirror of HingeLower1 on the negative Y side; only the Y sign and the Z angle sign
            ' change, and the profiles are identical.
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, -(DimHeadDia.Value / 2) * 0.98, -DimHatDep.Value / 4)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(Math.PI, 0.0, -Math.PI / 2)
            newMatrix = GetTransformationMatrix(translation, eulerangle)
            newMatrix = base * newMatrix
            CylHelper.SetActiveMatrix(New Matrix4X4)
            Dim box3 As New Collections.ObjectModel.Collection(Of Position)
            box3.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            box3.Add(New Position(-0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            box3.Add(New Position(-0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            box3.Add(New Position(0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            box3.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))


            Dim box4 As New Collections.ObjectModel.Collection(Of Position)
            box4.Add(New Position(0.0127, (-(DimHatDep.Value / 2)) / 2, 0.0))
            box4.Add(New Position(-0.0127, ((-(DimHatDep.Value / 2)) / 2), 0.0))
            box4.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            box4.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            box4.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2), 0.0))
            Dim HingeGeometry2 As Geometry3d = New Ruled3d(New LineString3d(box3), New LineString3d(box4), True)
            HingeGeometry2.Transform(newMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower2") = HingeGeometry2

            'Flat Cylinder to hold Ruled3d Hinge
            Dim MainLine3 As Boolean = True
            ' The upper pair drops the half turn about X, sits at +DimHatDep/4 in Z and at 99
            ' percent of the head radius in Y.
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, (DimHeadDia.Value / 2 * 0.99), DimHatDep.Value / 4)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, Math.PI / 2)
            newMatrix = GetTransformationMatrix(translation, eulerangle)
            newMatrix = base * newMatrix
            CylHelper.SetActiveMatrix(New Matrix4X4)
            Dim box5 As New Collections.ObjectModel.Collection(Of Position)
            ' Upper profiles stand out by only 1 percent of the head radius beyond the width
            ' offset: 0.018288 + 0.001293 = 0.019581 with the defaults, against 0.020874 for the
            ' lower pair.
            box5.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            box5.Add(New Position(-0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            box5.Add(New Position(-0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            box5.Add(New Position(0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            box5.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))


            Dim box6 As New Collections.ObjectModel.Collection(Of Position)
            box6.Add(New Position(0.0127, (-(DimHatDep.Value / 2)) / 2, 0.0))
            box6.Add(New Position(-0.0127, ((-(DimHatDep.Value / 2)) / 2), 0.0))
            box6.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            box6.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            box6.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2), 0.0))
            Dim HingeGeometry3 As Geometry3d = New Ruled3d(New LineString3d(box5), New LineString3d(box6), True)
            HingeGeometry3.Transform(newMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper1") = HingeGeometry3

            'Flat Cylinder to hold Ruled3d Hinge
            Dim MainLine4 As Boolean = True
            ' Mirror of HingeUpper1 on the negative Y side.
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, -(DimHeadDia.Value / 2) * 0.99, DimHatDep.Value / 4)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -Math.PI / 2)
            newMatrix = GetTransformationMatrix(translation, eulerangle)
            newMatrix = base * newMatrix
            CylHelper.SetActiveMatrix(New Matrix4X4)
            Dim box7 As New Collections.ObjectModel.Collection(Of Position)
            box7.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            box7.Add(New Position(-0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            box7.Add(New Position(-0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            box7.Add(New Position(0.0127, (0.00635 - (DimHatDep.Value / 2) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            box7.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2) + 0.0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))


            Dim box8 As New Collections.ObjectModel.Collection(Of Position)
            box8.Add(New Position(0.0127, (-(DimHatDep.Value / 2)) / 2, 0.0))
            box8.Add(New Position(-0.0127, ((-(DimHatDep.Value / 2)) / 2), 0.0))
            box8.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            box8.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            box8.Add(New Position(0.0127, ((-(DimHatDep.Value / 2)) / 2), 0.0))
            Dim HingeGeometry4 As Geometry3d = New Ruled3d(New LineString3d(box7), New LineString3d(box8), True)
            HingeGeometry4.Transform(newMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper2") = HingeGeometry4

            'Housing Cylinder Alignment
            If (DimHeadDep.Value - ((DimHatDep.Value * 2) + (DimHatDep.Value / 6) + (DimHatDep.Value / 2))) > 0 Then
                ' Locally the housing starts one further hat depth down along Z.
                translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
                eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
                newMatrix = GetTransformationMatrix(translation, eulerangle)
                newMatrix = base * newMatrix
                CylHelper.SetActiveMatrix(New Matrix4X4)
                cylGeom = CylHelper.CreateCylinder(OccurrenceConnection, DimHousDia.Value / 2, DimHeadDep.Value - ((DimHatDep.Value * 2) + (DimHatDep.Value / 6) + (DimHatDep.Value / 2)))
                cylGeom.Transform(newMatrix)
                SimplePhysical.Outputs("Housing") = cylGeom
            End If

            'EllipticalDish Alignment
            Dim MainLine5 As Boolean = True
            ' The dish sits at -(DimHeadDep - 1.5 * DimHatDep) in local Z, -0.170053 with the
            ' defaults, and has no guard, so it is built even when the hat depth is zero.
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -(DimHeadDep.Value - (DimHatDep.Value * 1.5)))
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
            newMatrix = GetTransformationMatrix(translation, eulerangle)
            newMatrix = base * newMatrix
            CylHelper.SetActiveMatrix(New Matrix4X4)
            ' Dish radius is 80 percent of the head radius, 0.103429 with the defaults; the two
            ' remaining sizes are both half the hat depth, 0.025781.
            cylGeom = CylHelper.CreateEllipticalDish(OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value / 2, DimHatDep.Value / 2)
            cylGeom.Transform(newMatrix)
            SimplePhysical.Outputs("LED") = cylGeom

            'LED for bottom Alignment
            If (DimHatDep.Value / 6) > 0 Then
                ' Reached only when DimHatDep / 6 > 0, that is, for a positive hat depth. The
                ' local Z offset is -DimHatDep minus the housing length, -0.051562 - 0.109897 =
                ' -0.161459 with the defaults; that length is used here even when the housing
                ' itself was skipped.
                translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value - (DimHeadDep.Value - ((DimHatDep.Value * 2) + (DimHatDep.Value / 6) + (DimHatDep.Value / 2))))
                eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
                newMatrix = GetTransformationMatrix(translation, eulerangle)
                newMatrix = base * newMatrix
                CylHelper.SetActiveMatrix(New Matrix4X4)
                ' Lumenaire1 is a thin disc at 90 percent of the head radius, 0.116357, and one
                ' sixth of the hat depth, 0.008594, thick with the defaults.
                cylGeom = CylHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.9 / 2, DimHatDep.Value / 6)
                cylGeom.Transform(newMatrix)
                SimplePhysical.Outputs("Lumenaire1") = cylGeom
            End If

            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            base = GetTransformationMatrix(translation, eulerangle)
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            base = GetTransformationMatrix(translation, eulerangle)
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            base = GetTransformationMatrix(translation, eulerangle)
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            base = GetTransformationMatrix(translation, eulerangle)
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            base = GetTransformationMatrix(translation, eulerangle)
            translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, -DimHatDep.Value)
            eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
            base = GetTransformationMatrix(translation, eulerangle)

        Catch ex As Exception
            ' Throw without an argument rethrows the same exception with its original stack trace.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the assembly outputs current. It caches the occurrence as Equipment first because the
    ''' cable port helpers read _equipment; if the occurrence is not Equipment, the cast fails and
    ''' the exception is rethrown unchanged.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()


        Try

            _equipment = CType(Occurrence, Equipment)

            ' Create/Evaluate Datum1.     
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A datum the user deleted is never recreated; otherwise a missing one is created,
                ' and an existing one is re-evaluated only while the assembly still controls it.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    ' Evaluate only if it is controlled by the Assembly.
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' CanDeleteIndependently follows user control, so the datum can be deleted on its
                ' own only once the user has taken over its behavior.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Create/Evaluate CablePort.     
            If Not CablePort1.HasBeenDeletedByUser Then
                ' The cable port follows the same create-or-evaluate rule as the datum.
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    ' Evaluate only if it is controlled by the Assembly.
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' EvaluateWeightCG has an empty body, so this call sets no weight or CG values.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Function CreateCablePort1() As BusinessObject

        ' The port takes the equipment's part number and index 1; _equipment must already be set
        ' by EvaluateAssembly, or this line throws a null reference error.
        Dim defaultCablePort1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        ' Set the ReferenceGeometry of the Constraint object as the AssemblyOutput object.
        ' The CablePort1.Output may be null.
        defaultCablePort1.PortConstraint.ReferenceGeometry = CablePort1.Output()


        Dim bo As BusinessObject = defaultCablePort1

        ' Evaluate the CablePort1.
        EvaluateCablePort1(bo)

        ' The returned port has already been placed by EvaluateCablePort1, so a new port and a
        ' re-evaluated one end up in the same place.
        Return bo

    End Function
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)

        ' The cast fails if the output holds anything other than a CablePort.
        Dim port As CablePort = CType(businessObject, CablePort)

        ' The placement type is set again on every evaluation, not only at creation.
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Adjust the Location and NormalVector of the DistributionPort.

        Dim translation As Vector
        Dim eulerangle As Vector

        translation = New Ingr.SP3D.Common.Middle.Vector(0.0, 0.0, 0.0)
        eulerangle = New Ingr.SP3D.Common.Middle.Vector(0.0, Math.PI / 2, 0.0)
        ' The local offset is zero and the only rotation is a quarter turn about Y; the equipment
        ' matrix ties the port to the equipment, so each evaluation moves and turns it with the
        ' equipment.
        Dim mat As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerangle), Matrix4X4)
        ' With a zero local offset the combined origin is the equipment's own origin; the normal
        ' is the combined X axis.
        port.Location = mat.Origin
        port.NormalVector = mat.XAxis
    End Sub
    Private Function CreateDatumPoint1() As BusinessObject

        ' Create the default Datum1.
        Dim location As Position
        location = New Position(0, 0, 0)
        ' The datum is created at the origin and then placed by EvaluateDatumPoint1, so creation
        ' and later evaluation share one placement rule.
        Dim defaultDatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), location, False)

        Dim bo As BusinessObject = defaultDatumPoint1

        ' Evaluate the default DatumPoint1.
        EvaluateDatumPoint1(bo)

        Return bo
    End Function
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)

        Dim datumShape As GenericShape = CType(businessObject, GenericShape)

        ' Set the Position and Orientation of the DatumPoint1.
        ' Conditional logic can be implemented to determine the position.

        Dim location As Position
        ' The datum always goes at the parent's origin; change this position to move it.
        location = New Position(0, 0.0, 0)

        ' We must position the Datum relative to the Parent System coordinate
        ' system since Datum created by CreateDatumPlane and CreateDatumShape
        ' always assume Parent System coordinate axis.

        SetChildPositonRelativeToParent(datumShape, location)

    End Sub
    ' Define local functions required for the computation of the Output
    Private Function ArcTan(ByVal d As Double) As Double
        ' Returns the angle in radians in the open range -pi/2 to pi/2; ArcTan(1) is about 0.7854.
        Return System.Math.Atan(d)
    End Function

    ''' <summary>
    ''' Flat copy of a PipePortDef's values, taken once in the constructor; later changes to the
    ''' definition do not reach these fields.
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
        Public Sub New(pipePortDef As PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take the definition's values only when
            ' TerminationClass is 5 and are zero for any other class, while
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are copied for every
            ' class.
            If 5 = pipePortDef.TerminationClass Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            ' FlowDirection is converted with CInt and stored in a Long field.
            Me.FlowDirection = CInt(pipePortDef.FlowDirection)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is split into its numeric size and its units text.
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

    ''' <summary>
    ''' Meets the ICustomWeightCG contract with an empty body; EvaluateAssembly calls it last, and
    ''' it changes nothing on the object passed in.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
        '''''''telling the catalog equip assembly that this symbol will have custom Weight and CG values for bom reporting
    End Sub
End Class
