' Builds a parametric equipment symbol from catalog dimension inputs. ConstructOutputs places
' extruded boxes, plates and bolt blocks, hinge and terminal cylinders and one trapezoid in the
' physical aspect. EvaluateAssembly creates or re-places a datum point and ten cable ports on the
' equipment. Every placement goes through GetTransformationMatrix, which turns a translation and
' rotations about X, Y and Z into a Matrix4X4. All graphics except the two cover plates are
' carried by one shared parent matrix, while ports are carried by the equipment's own matrix.
' EvaluateAssembly must store the occurrence in _equipment before any port method runs, and each
' graphic is built only when its derived size is positive.
#Region "Imports"
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
#End Region

''' <summary>
''' Symbol class driven through two overrides: ConstructOutputs fills the physical aspect with
''' graphics, and EvaluateAssembly manages the datum point and cable port outputs declared below.
''' Inputs, outputs and the aspect are public fields identified by the index and name arguments of
''' their attributes, and the code reads every dimension through its Value property.
''' </summary>
<VariableOutputs>
<SymbolVersion("1.0.0.0")>
<CacheOption(CType(4, CacheOptionType))>
Public Class D2D_CD

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Variables"

    ''' <summary>
    ''' Equipment occurrence cast from Occurrence at the start of EvaluateAssembly. The port create
    ''' and evaluate methods read its Part.PartNumber and Matrix, so they can run only after that
    ''' assignment; ConstructOutputs does not read it.
    ''' </summary>
    Dim _equipment As Equipment

#End Region

#Region "Inputs"

    ''' <summary>
    ''' Catalog part input at index 1; the dimension inputs follow at indices 2 to 16, each with a
    ''' name, a description and a default value as its fourth argument.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' DimGenA1 recurs in many depth offsets: with the default 0.071374 it joins DimGenC1, DimL_LU
    ''' and half of DimGenD1 in the parent translation, and it sets the Y of CablePort2, 7 and 8.
    ''' </summary>
    <InputDouble(2, "DimGenA1", "A1", 0.071374)>
    Public DimGenA1 As InputDouble

    ''' <summary>
    ''' DimGenB1 appears only in the Y offset -DimL_LU - DimGenB1 of CablePort1, 4, 6 and 10; the
    ''' graphics never read it.
    ''' </summary>
    <InputDouble(3, "DimGenB1", "B1", 0.118364)>
    Public DimGenB1 As InputDouble

    <InputDouble(4, "DimGenC1", "C1", 0.1651)>
    Public DimGenC1 As InputDouble

    <InputDouble(5, "DimGenD1", "D1", 0.033274)>
    Public DimGenD1 As InputDouble

    ''' <summary>
    ''' DimGenE1 only sets the X of CablePort10 (negative) and CablePort6 (positive), either side of
    ''' CablePort1 at X = 0.
    ''' </summary>
    <InputDouble(6, "DimGenE1", "E1", 0.12954)>
    Public DimGenE1 As InputDouble

    ''' <summary>
    ''' DimH_LU and DimH_U stack above DimPnlH2 and DimPnlH to set the heights of the upper bolt
    ''' blocks, the upper hinges and ports 2 to 4.
    ''' </summary>
    <InputDouble(7, "DimH_LU", "Panel Low to Upper Height", 0.342646)>
    Public DimH_LU As InputDouble

    ''' <summary>
    ''' DimH_LU2 sets the height of both upper boxes and is counted twice in the trapezoid's
    ''' translation.
    ''' </summary>
    <InputDouble(8, "DimH_LU2", "Panel Low to Upper Height2", 1.57861)>
    Public DimH_LU2 As InputDouble

    <InputDouble(9, "DimH_U", "Panel Upper Height", 0.1397)>
    Public DimH_U As InputDouble

    ''' <summary>
    ''' DimL_LU guards both cover plates, which are built only when DimL_LU/8 is positive; it also
    ''' sets the bolt block depth, a hinge cylinder size and part of many offsets.
    ''' </summary>
    <InputDouble(10, "DimL_LU", "Panel Low to Upper Length", 0.023368)>
    Public DimL_LU As InputDouble

    ''' <summary>
    ''' DimPnlH guards the eight bolt blocks and both terminals, and with DimPnlH2 it gives the
    ''' total lower height DimPnlH2 + 2*DimPnlH (1.064006 with the defaults) that sets the parent
    ''' frame's vertical offset and the lower box height.
    ''' </summary>
    <InputDouble(11, "DimPnlH", "Panel Low Height", 0.173228)>
    Public DimPnlH As InputDouble

    <InputDouble(12, "DimPnlH2", "Panel Low Height2", 0.71755)>
    Public DimPnlH2 As InputDouble

    ''' <summary>
    ''' The field DimPnlPltDep is registered under the input name DimPlateDep; the cover plates use
    ''' it as their Y extent and CablePort4 uses a third of it.
    ''' </summary>
    <InputDouble(13, "DimPlateDep", "Panel Plate Depth", 0.0381)>
    Public DimPnlPltDep As InputDouble

    ''' <summary>
    ''' Registered as DimPlateLen; sets the Z extent of both cover plates and, divided by 5, their Z
    ''' offset (-0.0762 with the default).
    ''' </summary>
    <InputDouble(14, "DimPlateLen", "Panel Plate Length", 0.381)>
    Public DimPnlPltLen As InputDouble

    ''' <summary>
    ''' Every use of DimPnlW scales it by 1.05 (0.5835396 with the default): that is the full width
    ''' of LowerBox and the base from which the narrower boxes subtract multiples of DimPnlH.
    ''' </summary>
    <InputDouble(15, "DimPnlW", "Panel Low Width", 0.555752)>
    Public DimPnlW As InputDouble

    ''' <summary>
    ''' DimGenF1 only sets the X of CablePort5 and 7 (+F1) and CablePort8 and 9 (-F1).
    ''' </summary>
    <InputDouble(16, "DimGenF1", "F1", 0.089154)>
    Public DimGenF1 As InputDouble

#End Region

#Region "Outputs"

    ''' <summary>
    ''' Output index 1 holds the datum shape made by CreateDatumPoint1; the ten cable ports follow,
    ''' each handled by its own Create and Evaluate pair.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort10"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort10 As AssemblyOutput

    <AssemblyOutput(4, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput

    <AssemblyOutput(5, "CablePort3"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort3 As AssemblyOutput

    <AssemblyOutput(6, "CablePort4"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort4 As AssemblyOutput

    <AssemblyOutput(7, "CablePort5"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort5 As AssemblyOutput

    <AssemblyOutput(8, "CablePort6"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort6 As AssemblyOutput

    <AssemblyOutput(9, "CablePort7"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort7 As AssemblyOutput

    <AssemblyOutput(10, "CablePort8"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort8 As AssemblyOutput

    <AssemblyOutput(11, "CablePort9"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort9 As AssemblyOutput

#End Region

#Region "Aspects"

    ''' <summary>
    ''' Every graphic from ConstructOutputs is stored in this aspect under a fixed name such as
    ''' CoverPlate or Hinge3; a name whose guard fails is not assigned on that run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

#End Region

#Region "Private Function: GetTransformationMatrix(translation As Vector, eulerAngles As Vector)"

    ''' <summary>
    ''' Builds a 4x4 placement from a translation and rotations about X, Y and Z by way of a
    ''' unit quaternion. The variables hold these half-angle values:
    ''' sinRotationYDiv2 = sin(Y/2), cosRotationYDiv2 = cos(Y/2), sinRotationZDiv2 = sin(Z/2),
    ''' cosRotationZDiv2 = cos(Z/2), sinRotationXDiv2 = sin(X/2) and
    ''' cosRotationXDiv2 = cos(X/2). No return type is declared, so the result is
    ''' typed Object, and the port code casts it back with CType.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Converts Euler angles to a rotation matrix
        ' translation: P.X, P.Y, P.Z
        ' eulerAngles: rotations about X, Y and Z
        Dim sinRotationYDiv2 As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cosRotationYDiv2 As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sinRotationZDiv2 As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cosRotationZDiv2 As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sinRotationXDiv2 As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cosRotationXDiv2 As Double = System.Math.Cos(eulerAngles.X / 2)
        ' The two shared products are computed once and reused in both p3 and p6.
        Dim cosRotationYDiv2CosRotationZDiv2 As Double = cosRotationYDiv2 * cosRotationZDiv2
        Dim sinRotationYDiv2SinRotationZDiv2 As Double = sinRotationYDiv2 * sinRotationZDiv2
        ' p3, p4, p5 and p6 are the x, y, z and w components of the unit quaternion for a rotation
        ' about X first, then Y, then Z, about fixed axes.
        Dim p3 As Double = (sinRotationXDiv2 * (cosRotationYDiv2CosRotationZDiv2)) - (cosRotationXDiv2 * sinRotationYDiv2SinRotationZDiv2)
        Dim p4 As Double = (cosRotationXDiv2 * sinRotationYDiv2 * cosRotationZDiv2) + (sinRotationXDiv2 * cosRotationYDiv2 * sinRotationZDiv2)
        Dim p5 As Double = (cosRotationXDiv2 * cosRotationYDiv2 * sinRotationZDiv2) - (sinRotationXDiv2 * sinRotationYDiv2 * cosRotationZDiv2)
        Dim p6 As Double = (cosRotationXDiv2 * cosRotationYDiv2CosRotationZDiv2) + (sinRotationXDiv2 * sinRotationYDiv2SinRotationZDiv2)
        ' A new matrix is created on each call, so no caller shares its result with another.
        Dim spxMat As New Matrix4X4

        ' Indices 0 to 2 take the image of the local X axis, 4 to 6 the Y axis and 8 to 10 the Z
        ' axis, from the standard quaternion-to-rotation formulas; with all angles zero, p6 is 1
        ' and the rest are 0, so this block is the identity.
        spxMat.SetIndexValue(0, (p6 * p6) + (p3 * p3) - (p4 * p4) - (p5 * p5))
        spxMat.SetIndexValue(1, (2 * p3 * p4) + (2 * p6 * p5))
        spxMat.SetIndexValue(2, (2 * p3 * p5) - (2 * p6 * p4))
        spxMat.SetIndexValue(3, 0)
        ' Example: eulerAngles (0, 0, π) gives p5 = 1 and p3 = p4 = p6 = 0, so index 0 and index 5
        ' become -1 and index 10 becomes 1. That is a half turn about Z that flips X and Y, as
        ' several bolt blocks use.
        spxMat.SetIndexValue(4, (2 * p3 * p4) - (2 * p6 * p5))
        spxMat.SetIndexValue(5, ((p6 * p6) - (p3 * p3) + (p4 * p4) - (p5 * p5)))
        spxMat.SetIndexValue(6, (2 * p4 * p5) + (2 * p6 * p3))
        spxMat.SetIndexValue(7, 0)
        ' Example: eulerAngles (0, π/2, 0), used by seven of the ports, gives p4 = p6 = √2/2 and
        ' p3 = p5 = 0, so index 2 makes the X axis (0, 0, -1) and index 8 makes the Z axis (1, 0,
        ' 0).
        spxMat.SetIndexValue(8, (2 * p3 * p5) + (2 * p6 * p4))
        spxMat.SetIndexValue(9, (2 * p4 * p5) - (2 * p6 * p3))
        spxMat.SetIndexValue(10, (p6 * p6) - (p3 * p3) - (p4 * p4) + (p5 * p5))
        spxMat.SetIndexValue(11, 0)
        ' Translation goes in indices 12 to 14 with 1 at index 15, so a point is rotated about the
        ' local origin first and then moved by the translation.
        spxMat.SetIndexValue(12, translation.X)
        spxMat.SetIndexValue(13, translation.Y)
        spxMat.SetIndexValue(14, translation.Z)
        spxMat.SetIndexValue(15, 1)

        Return spxMat
    End Function
#End Region

#Region "ConstructOutputs"

    ''' <summary>
    ''' Builds every graphic from the current input values. Each block computes a translation and
    ''' Euler angles, turns them into spxMat, builds a shape centred on the local origin, transforms
    ''' it and stores it by name. All blocks except the two cover plates also multiply by
    ''' parentMatrix, so their offsets are written in the parent frame rather than in symbol axes.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            'Boilerplate code for getting the geometry helper
            Dim sgh As New SymbolGeometryHelper
            ' spxMat is reassigned in every block before it is used, so no placement carries over
            ' from one block to the next.
            Dim spxMat As New Matrix4X4
            ' parentMatrix is replaced before the first block that multiplies by it, and it must
            ' be computed before any bolt, hinge, box, terminal or trapezoid block.
            Dim parentMatrix As New Matrix4X4

            ' True only when DimL_LU is positive; for zero or a negative value the thickness
            ' DimL_LU/8 would not be positive, so CoverPlate is skipped.
            If (DimL_LU.Value / 8.0 > 0) Then
                ' With the defaults this is (0.0972566, -0.307213, -0.0762): X is one sixth of the
                ' scaled width, and Y steps back by DimGenC1, DimL_LU, half of DimGenD1, DimGenA1,
                ' half the plate depth and half of DimL_LU.
                Dim translation As New Vector((DimPnlW.Value * 1.05) / 6.0, -DimGenC1.Value - DimL_LU.Value - DimGenD1.Value / 2.0 - DimGenA1.Value - DimPnlPltDep.Value / 2.0 - DimL_LU.Value / 2.0, (-DimPnlPltLen.Value / 5.0))
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                ' Five points make a closed rectangle in the local YZ plane, centred on the
                ' origin, DimPnlPltDep wide in Y and DimPnlPltLen tall in Z; the last point
                ' repeats the first to close the outline.
                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                points.Add(New Position(0, (-DimPnlPltDep.Value / 2.0), (-DimPnlPltLen.Value / 2.0), False))
                points.Add(New Position(0, (DimPnlPltDep.Value / 2.0), (-DimPnlPltLen.Value / 2.0), False))
                points.Add(New Position(0, (DimPnlPltDep.Value / 2.0), (DimPnlPltLen.Value / 2.0), False))
                points.Add(New Position(0, (-DimPnlPltDep.Value / 2.0), (DimPnlPltLen.Value / 2.0), False))
                points.Add(New Position(0, (-DimPnlPltDep.Value / 2.0), (-DimPnlPltLen.Value / 2.0), False))

                ' The rectangle is extruded along +X from x = 0 to DimL_LU/8 (0.002921 with the
                ' default), so the translation X marks the near face of the plate, not its centre.
                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimL_LU.Value / 8.0, True)
                ' No parentMatrix here: the cover plates are placed in symbol coordinates by their
                ' own translation, with no rotation.
                geom.Transform(spxMat)

                SimplePhysical.Outputs("CoverPlate") = geom
            End If

            If (DimL_LU.Value / 8.0 > 0) Then
                ' Mirror of CoverPlate: only the X sign differs, so with the defaults the two
                ' plates sit at ±0.0972566 and share every other offset and size.
                Dim translation As New Vector(((-DimPnlW.Value * 1.05)) / 6.0, -DimGenC1.Value - DimL_LU.Value - DimGenD1.Value / 2.0 - DimGenA1.Value - DimPnlPltDep.Value / 2.0 - DimL_LU.Value / 2.0, (-DimPnlPltLen.Value / 5.0))
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                points.Add(New Position(0, (-DimPnlPltDep.Value / 2.0), (-DimPnlPltLen.Value / 2.0), False))
                points.Add(New Position(0, (DimPnlPltDep.Value / 2.0), (-DimPnlPltLen.Value / 2.0), False))
                points.Add(New Position(0, (DimPnlPltDep.Value / 2.0), (DimPnlPltLen.Value / 2.0), False))
                points.Add(New Position(0, (-DimPnlPltDep.Value / 2.0), (DimPnlPltLen.Value / 2.0), False))
                points.Add(New Position(0, (-DimPnlPltDep.Value / 2.0), (-DimPnlPltLen.Value / 2.0), False))

                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimL_LU.Value / 8.0, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("CoverPlate2") = geom
            End If
            'Bolt Placement

            Dim parentEulerAngles As New Vector(4.71238898038469, Math.PI, 0)
            ' parentEulerAngles is (3π/2, π, 0). Traced through GetTransformationMatrix it gives
            ' p4 = p5 = -√2/2 and p3 = p6 = 0, so the index values map local X to -X, local Y to
            ' +Z and local Z to +Y. Heights written as Y in the blocks below end up vertical, and
            ' depths written as Z end up along Y.
            Dim parentTranslation As New Vector(0, -DimGenA1.Value - DimGenC1.Value - DimL_LU.Value - DimGenD1.Value / 2.0 - DimL_LU.Value / 2.0, -(DimPnlH2.Value + DimPnlH.Value * 2.0) / 2.0)

            ' With the defaults parentTranslation is (0, -0.288163, -0.532003), half the total
            ' lower height below the origin in Z; every later block uses this matrix as its left
            ' factor, so changing it moves all those graphics together.
            parentMatrix = GetTransformationMatrix(parentTranslation, parentEulerAngles)

            ' Bolt block guard: true only when DimPnlH is positive, because DimPnlH/1.5 is the
            ' extrusion length.
            If (((DimPnlH.Value) / 1.5 > 0)) Then
                ' Offsets in the parent frame: X is half the scaled width (0.2917698 with the
                ' defaults), Y is DimPnlH, and Z is DimGenC1 + DimL_LU + DimGenD1/2 + DimGenA1
                ' (0.276479).
                Dim translation As New Vector((DimPnlW.Value) * 1.05 / 2.0, (DimPnlH.Value), DimGenC1.Value + (DimL_LU.Value) + (DimGenD1.Value / 2.0) + (DimGenA1.Value))
                ' The half turn about Z reverses local X, so this block extrudes toward -X from
                ' its start point; the rectangle is symmetric in Y, so only the extrusion
                ' direction changes.
                Dim eulerAngles As New Vector(0, 0, Math.PI)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                ' Parent on the left and local placement on the right; matrix products do not
                ' commute, so the order of the factors decides which frame the offsets are
                ' measured in.
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                ' The *2.0 and /2.0 cancel, so the rectangle spans ±DimGenD1 in Y and ±DimL_LU/2
                ' in Z around the origin.
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))

                ' Extruded along +X by DimPnlH/1.5 (0.1154853 with the default), starting at the
                ' translation point.
                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimPnlH.Value) / 1.5, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("BoltPlacement") = geom
            End If

            If (((DimPnlH.Value) / 1.5 > 0)) Then
                ' Same as BoltPlacement but raised by DimPnlH2, to a height of DimPnlH + DimPnlH2
                ' (0.890778 with the defaults).
                Dim translation As New Vector((DimPnlW.Value) * 1.05 / 2.0, (DimPnlH.Value) + (DimPnlH2.Value), DimGenC1.Value + (DimL_LU.Value) + (DimGenD1.Value / 2.0) + (DimGenA1.Value))
                Dim eulerAngles As New Vector(0, 0, Math.PI)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))

                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimPnlH.Value) / 1.5, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("BoltPlacement2") = geom
            End If

            If (((DimPnlH.Value) / 1.5 > 0)) Then
                ' Left counterpart at minus half the scaled width with zero rotation, so it
                ' extrudes toward +X. Both this block and BoltPlacement2 therefore run inward from
                ' opposite edges.
                Dim translation As New Vector((-DimPnlW.Value) * 1.05 / 2, (DimPnlH.Value) + (DimPnlH2.Value), DimGenC1.Value + (DimL_LU.Value) + (DimGenD1.Value / 2.0) + (DimGenA1.Value))
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))

                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimPnlH.Value) / 1.5, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("BoltPlacement3") = geom
            End If

            If (((DimPnlH.Value) / 1.5 > 0)) Then
                ' Lower left block, pairing with BoltPlacement at the lower right; the two extrude
                ' inward from opposite edges at the same height.
                Dim translation As New Vector(((-DimPnlW.Value) * 1.05) / 2, DimPnlH.Value, DimGenC1.Value + (DimL_LU.Value) + (DimGenD1.Value / 2.0) + (DimGenA1.Value))
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-DimL_LU.Value) / 2.0, False))

                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimPnlH.Value) / 1.5, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("BoltPlacement4") = geom
            End If

            If (((DimPnlH.Value) / 1.5 > 0)) Then
                ' Upper blocks sit at X ±(DimPnlH/1.5)/1.8 (±0.0641585 with the default) and
                ' height DimH_LU + DimPnlH2 + DimPnlH + DimH_U (1.373124). DimL_LU is added and
                ' then subtracted, so Z reduces to DimGenA1 + DimGenC1 + DimGenD1/2 + DimL_LU/2 -
                ' DimL_LU/2.4, which is 0.255058.
                Dim translation As New Vector((((DimPnlH.Value) / 1.5) / 1.8), ((DimH_LU.Value) + (DimPnlH2.Value) + (DimPnlH.Value) + (DimH_U.Value)), ((-(DimL_LU.Value) / 1.2) / 2.0 + DimGenA1.Value + DimGenC1.Value + DimL_LU.Value + DimGenD1.Value / 2.0 + DimL_LU.Value / 2.0) - DimL_LU.Value)
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                ' Upper blocks use a shorter Z extent, DimL_LU/1.2 (0.0194733 with the default),
                ' instead of the full DimL_LU.
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value / 1.2) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value / 1.2) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))

                ' BoltPlacement5 has zero rotation and extrudes from +0.0641585 toward +X;
                ' BoltPlacement6 turns half a turn and extrudes from -0.0641585 toward -X. That
                ' leaves a gap of twice the offset between them.
                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimPnlH.Value) / 1.5, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("BoltPlacement5") = geom
            End If

            If (((DimPnlH.Value) / 1.5 > 0)) Then
                ' Mirror of BoltPlacement5 in X, with the half turn so the extrusion runs toward
                ' -X, away from the centre.
                Dim translation As New Vector((-((DimPnlH.Value) / 1.5) / 1.8), ((DimH_LU.Value) + (DimPnlH2.Value) + (DimPnlH.Value) + (DimH_U.Value)), ((-(DimL_LU.Value) / 1.2) / 2.0 + DimGenA1.Value + DimGenC1.Value + DimL_LU.Value + DimGenD1.Value / 2.0 + DimL_LU.Value / 2.0) - DimL_LU.Value)
                Dim eulerAngles As New Vector(0, 0, Math.PI)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value / 1.2) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value / 1.2) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))

                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimPnlH.Value) / 1.5, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("BoltPlacement6") = geom
            End If

            If (((DimPnlH.Value) / 1.5 > 0)) Then
                ' BoltPlacement7 and 8 repeat 5 and 6 one DimH_U lower, at a height of DimH_LU +
                ' DimPnlH2 + DimPnlH (1.233424 with the defaults).
                Dim translation As New Vector((((DimPnlH.Value) / 1.5) / 1.8), ((DimH_LU.Value) + (DimPnlH2.Value) + (DimPnlH.Value)), ((-(DimL_LU.Value) / 1.2) / 2.0 + DimGenA1.Value + DimGenC1.Value + DimL_LU.Value + DimGenD1.Value / 2.0 + DimL_LU.Value / 2.0) - DimL_LU.Value)
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value / 1.2) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value / 1.2) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))

                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimPnlH.Value) / 1.5, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("BoltPlacement7") = geom
            End If

            If (((DimPnlH.Value) / 1.5 > 0)) Then
                Dim translation As New Vector((-((DimPnlH.Value) / 1.5) / 1.8), ((DimH_LU.Value) + (DimPnlH2.Value) + (DimPnlH.Value)), ((-(DimL_LU.Value) / 1.2) / 2.0 + DimGenA1.Value + DimGenC1.Value + DimL_LU.Value + DimGenD1.Value / 2.0 + DimL_LU.Value / 2.0) - DimL_LU.Value)
                Dim eulerAngles As New Vector(0, 0, Math.PI)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))
                points.Add(New Position(0, (DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value / 1.2) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (DimL_LU.Value / 1.2) / 2.0, False))
                points.Add(New Position(0, (-DimGenD1.Value * 2.0) / 2.0, (-(DimL_LU.Value) / 1.2) / 2.0, False))

                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimPnlH.Value) / 1.5, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("BoltPlacement8") = geom
            End If

            '' Fir Tree Bolt Placement
            Dim translation2 As New Vector(0, (DimH_LU2.Value) - (DimH_LU.Value) - DimPnlH.Value - DimPnlH2.Value - (DimH_U.Value * 3.0) - DimH_U.Value / 4.0 + DimH_LU2.Value, DimGenA1.Value / 1.5 + DimL_LU.Value / 8.0)
            ' Quarter turn about Z for the trapezoid. The translation Y just above adds DimH_LU2
            ' twice and subtracts the stacked heights, giving 1.469771 with the defaults; Z is
            ' DimGenA1/1.5 + DimL_LU/8 (0.0505037).
            Dim eulerAngles2 As New Vector(0, 0, 1.5707963267948966)
            spxMat = GetTransformationMatrix(translation2, eulerAngles2)
            spxMat = parentMatrix * spxMat

            ' Reset before CreateTrapezoid because sgh builds this shape itself; the Projection3d
            ' blocks build their geometry directly and do not depend on the helper's matrix.
            sgh.SetActiveMatrix(New Matrix4X4())
            Dim geom1 As Geometry3d

            ' The last argument evaluates left to right, so DimH_U/4*4.65 means (DimH_U/4)*4.65.
            ' With the defaults it is 1.57861 - 0.169418 - 0.71755 - 0.4191 - 0.16240125 =
            ' 0.11014075.
            geom1 = sgh.CreateTrapezoid(OccurrenceConnection, (DimH_U.Value * 1.5), DimL_LU.Value / 4.0, DimH_U.Value / 1.5, DimL_LU.Value / 4.0, (DimH_LU2.Value) - (DimH_LU.Value - DimPnlH.Value) - DimPnlH2.Value - (DimH_U.Value * 3.0) - DimH_U.Value / 4.0 * 4.65, True)
            ' Read with the index layout GetTransformationMatrix uses (0–2, 4–6 and 8–10 as the
            ' images of X, Y and Z), the array sends X to Y, Y to Z and Z to X, with no
            ' translation.
            Dim RotationMatrix As New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True) ' Z Axis to X Axis
            ' The axis swap sits on the right of spxMat, so it reorients the trapezoid about its
            ' own origin before the quarter turn and the parent placement move it.
            geom1.Transform(spxMat * RotationMatrix)
            SimplePhysical.Outputs("BoltPlacement9") = geom1

            ' Hinge guard: true only when DimGenD1 is positive, because DimGenD1*2.5 (0.083185
            ' with the default) is passed as a cylinder size.
            If ((DimGenD1.Value * 2.5) > 0) Then
                ' The hinge sits just past the right edge of the scaled width, at DimL_LU/2 + half
                ' the scaled width (0.3034538). Its height is DimPnlH - DimGenD1*2.5/2 (0.1316355
                ' with the defaults).
                Dim translation1 As New Vector(DimL_LU.Value / 2.0 + DimPnlW.Value * 1.05 / 2.0, DimPnlH.Value - DimGenD1.Value * 2.5 / 2.0, DimGenA1.Value / 2.0)
                Dim eulerAngles1 As New Vector(0, 0, Math.PI / 2.0)
                spxMat = GetTransformationMatrix(translation1, eulerAngles1)
                spxMat = parentMatrix * spxMat

                sgh.SetActiveMatrix(New Matrix4X4())
                Dim geom As Geometry3d

                ' Sized from DimL_LU/2 and DimGenD1*2.5; the quarter turn in eulerAngles1
                ' reorients the cylinder before the parent placement.
                geom = sgh.CreateCylinder(OccurrenceConnection, DimL_LU.Value / 2.0, (DimGenD1.Value * 2.5))

                geom.Transform(spxMat)

                SimplePhysical.Outputs("Hinge") = geom
            End If

            If ((DimGenD1.Value * 2.5) > 0) Then
                ' Same hinge raised by DimPnlH2, to a height of 0.890778 - 0.0415925 = 0.8491855
                ' with the defaults.
                Dim translation1 As New Vector(DimL_LU.Value / 2.0 + DimPnlW.Value * 1.05 / 2.0, DimPnlH.Value + DimPnlH2.Value - DimGenD1.Value * 2.5 / 2.0, DimGenA1.Value / 2.0)
                Dim eulerAngles1 As New Vector(0, 0, Math.PI / 2.0)
                spxMat = GetTransformationMatrix(translation1, eulerAngles1)
                spxMat = parentMatrix * spxMat

                sgh.SetActiveMatrix(New Matrix4X4())
                Dim geom As Geometry3d

                geom = sgh.CreateCylinder(OccurrenceConnection, DimL_LU.Value / 2.0, (DimGenD1.Value * 2.5))

                geom.Transform(spxMat)

                SimplePhysical.Outputs("Hinge2") = geom
            End If

            If ((DimGenD1.Value * 2.5 > 0)) Then
                ' Upper hinges move inward to X = (scaled width - DimPnlH)/2 + DimL_LU/2
                ' (0.2168398 with the defaults), which is half the UpperBox width plus half of
                ' DimL_LU. Their height starts at 1.373124.
                Dim translation1 As New Vector((DimPnlW.Value * 1.05 - DimPnlH.Value) / 2.0 + DimL_LU.Value / 2.0, DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value, DimGenA1.Value / 1.5 / 2.0)
                Dim eulerAngles1 As New Vector(0, 0, Math.PI / 2.0)
                spxMat = GetTransformationMatrix(translation1, eulerAngles1)
                spxMat = parentMatrix * spxMat

                sgh.SetActiveMatrix(New Matrix4X4())
                Dim geom As Geometry3d

                geom = sgh.CreateCylinder(OccurrenceConnection, DimL_LU.Value / 2.0, (DimGenD1.Value * 2.5))

                geom.Transform(spxMat)

                SimplePhysical.Outputs("Hinge3") = geom
            End If

            If ((DimGenD1.Value * 2.5 > 0)) Then
                ' The lower of the two upper hinges drops DimH_U and a full DimGenD1*2.5 below
                ' Hinge3, giving 1.233424 - 0.083185 = 1.150239 with the defaults.
                Dim translation1 As New Vector((DimPnlW.Value * 1.05 - DimPnlH.Value) / 2.0 + DimL_LU.Value / 2.0, DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value - DimGenD1.Value * 2.5, DimGenA1.Value / 1.5 / 2.0)
                Dim eulerAngles1 As New Vector(0, 0, Math.PI / 2.0)
                spxMat = GetTransformationMatrix(translation1, eulerAngles1)
                spxMat = parentMatrix * spxMat

                sgh.SetActiveMatrix(New Matrix4X4())
                Dim geom As Geometry3d

                geom = sgh.CreateCylinder(OccurrenceConnection, DimL_LU.Value / 2.0, (DimGenD1.Value * 2.5))

                geom.Transform(spxMat)

                SimplePhysical.Outputs("Hinge4") = geom
            End If

            'Lower Box
            If (DimPnlW.Value * 1.05 > 0) Then
                ' LowerBox spans the full scaled width: it starts at -0.2917698 and is extruded
                ' 0.5835396 along +X, so it is centred on X = 0. Its Y offset is half the total
                ' lower height (0.532003), the same size as the parent's Z offset.
                Dim translation As New Vector((-DimPnlW.Value * 1.05) / 2.0, (DimPnlH2.Value + DimPnlH.Value * 2.0) / 2.0, DimGenA1.Value / 2.0)
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                ' The rectangle is as tall in Y as the whole lower stack, DimPnlH2 + 2*DimPnlH
                ' (1.064006), and DimGenA1 deep in Z, so with the translation it spans local Z
                ' from 0 to DimGenA1.
                points.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2.0) / 2.0, -DimGenA1.Value / 2.0, False))
                points.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2.0) / 2.0, -DimGenA1.Value / 2.0, False))
                points.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2.0) / 2.0, DimGenA1.Value / 2.0, False))
                points.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2.0) / 2.0, DimGenA1.Value / 2.0, False))
                points.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2.0) / 2.0, -DimGenA1.Value / 2.0, False))

                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimPnlW.Value * 1.05, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("LowerBox") = geom
            End If

            'Lower Box 2
            If ((DimPnlW.Value * 1.05 - DimPnlH.Value / 2.0 > 0)) Then
                ' Narrower and shorter than LowerBox by DimPnlH/2 each; the +DimPnlH/4 in Y keeps
                ' its centre at the same height, leaving a DimPnlH/4 inset at top and bottom. In Z
                ' it spans DimGenA1 to DimGenA1 + DimGenC1 + DimL_LU + DimGenD1/2, starting where
                ' LowerBox ends.
                Dim translation As New Vector((-(DimPnlW.Value * 1.05 - DimPnlH.Value / 2.0)) / 2.0, ((DimPnlH2.Value + DimPnlH.Value * 2.0) - DimPnlH.Value / 2.0) / 2.0 + DimPnlH.Value / 4.0, (DimGenC1.Value + DimL_LU.Value + DimGenD1.Value / 2.0) / 2.0 + DimGenA1.Value)
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                points.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2.0 - DimPnlH.Value / 2.0) / 2.0, (-DimGenC1.Value + (-DimL_LU.Value) + (-DimGenD1.Value / 2.0)) / 2.0, False))
                points.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2.0 - DimPnlH.Value / 2.0) / 2.0, (-DimGenC1.Value + (-DimL_LU.Value) + (-DimGenD1.Value / 2.0)) / 2.0, False))
                points.Add(New Position(0, (DimPnlH2.Value + DimPnlH.Value * 2.0 - DimPnlH.Value / 2.0) / 2.0, (DimGenC1.Value + (DimL_LU.Value) + (DimGenD1.Value / 2.0)) / 2.0, False))
                points.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2.0 - DimPnlH.Value / 2.0) / 2.0, (DimGenC1.Value + (DimL_LU.Value) + (DimGenD1.Value / 2.0)) / 2.0, False))
                points.Add(New Position(0, -(DimPnlH2.Value + DimPnlH.Value * 2.0 - DimPnlH.Value / 2.0) / 2.0, (-DimGenC1.Value + (-DimL_LU.Value) + (-DimGenD1.Value / 2.0)) / 2.0, False))

                ' The guard tests the same difference used as the extrusion length. A DimPnlH of
                ' twice the scaled width or more skips LowerBox2 instead of extruding a
                ' non-positive length.
                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimPnlW.Value * 1.05 - DimPnlH.Value / 2.0, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("LowerBox2") = geom
            End If

            'Terminals
            If (((DimPnlH.Value) / 1.55 > 0)) Then
                ' Terminals sit at X ±DimPnlH/2, at a height of 2*DimPnlH + DimPnlH2 - DimPnlH/4
                ' (1.020699 with the defaults), and at Z DimGenA1/1.5 + (DimGenC1 + DimGenD1)/2
                ' (0.1467697).
                Dim translation As New Vector(DimPnlH.Value / 2.0, DimPnlH.Value + DimPnlH2.Value + DimPnlH.Value - DimPnlH.Value / 4.0, DimGenA1.Value / 1.5 + (DimGenC1.Value + DimGenD1.Value) / 2.0)
                Dim eulerAngles As New Vector(0, 0, Math.PI / 2.0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                sgh.SetActiveMatrix(New Matrix4X4())
                Dim geom As Geometry3d

                ' Cylinder sizes are DimPnlH/4 (0.043307) and DimPnlH/1.55 (0.11176); the guard
                ' above tests the second of these.
                geom = sgh.CreateCylinder(OccurrenceConnection, (DimPnlH.Value) / 2.0 / 2.0, (DimPnlH.Value) / 1.55)

                geom.Transform(spxMat)

                SimplePhysical.Outputs("Terminal") = geom
            End If

            If (((DimPnlH.Value) / 1.55 > 0)) Then
                Dim translation As New Vector((-DimPnlH.Value) / 2.0, DimPnlH.Value + DimPnlH2.Value + DimPnlH.Value - DimPnlH.Value / 4.0, DimGenA1.Value / 1.5 + (DimGenC1.Value + DimGenD1.Value) / 2.0)
                Dim eulerAngles As New Vector(0, 0, Math.PI / 2.0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                sgh.SetActiveMatrix(New Matrix4X4())
                Dim geom As Geometry3d

                geom = sgh.CreateCylinder(OccurrenceConnection, (DimPnlH.Value) / 2.0 / 2.0, (DimPnlH.Value) / 1.55)

                geom.Transform(spxMat)

                SimplePhysical.Outputs("Terminal2") = geom
            End If

            'Upper Box
            If (DimPnlW.Value * 1.05 - DimPnlH.Value > 0) Then
                ' UpperBox is narrower than the scaled width by DimPnlH and centred on X = 0 like
                ' the lower boxes. Its Y centre is DimH_LU2 - 2*DimH_U (1.29921) and its height is
                ' 3*DimH_U, so it spans about 1.08966 to 1.50876 with the defaults.
                Dim translation As New Vector((-(DimPnlW.Value * 1.05 - DimPnlH.Value)) / 2.0, DimH_LU2.Value - DimH_U.Value * 3.0 / 2.0 - DimH_U.Value / 2.0, DimGenA1.Value / 1.5 / 2.0)
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                ' The rectangle is 3*DimH_U tall in Y and DimGenA1/1.5 deep in Z; with the
                ' translation's half-depth Z it spans local Z from 0 to DimGenA1/1.5.
                points.Add(New Position(0, (-DimH_U.Value * 3.0) / 2.0, (-DimGenA1.Value / 1.5) / 2.0, False))
                points.Add(New Position(0, (DimH_U.Value * 3.0) / 2.0, (-DimGenA1.Value / 1.5) / 2.0, False))
                points.Add(New Position(0, (DimH_U.Value * 3.0) / 2.0, DimGenA1.Value / 1.5 / 2.0, False))
                points.Add(New Position(0, (-DimH_U.Value * 3.0) / 2.0, DimGenA1.Value / 1.5 / 2.0, False))
                points.Add(New Position(0, (-DimH_U.Value * 3.0) / 2.0, (-DimGenA1.Value / 1.5) / 2.0, False))

                ' The extrusion length equals the guard's expression, so UpperBox is built only
                ' while the scaled width exceeds DimPnlH.
                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimPnlW.Value * 1.05 - DimPnlH.Value, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("UpperBox") = geom
            End If

            'Upper Box2
            If ((DimPnlW.Value * 1.05 - DimPnlH.Value - DimPnlH.Value / 2.0 > 0)) Then
                ' UpperBox2 narrows by a further DimPnlH/2 and shares UpperBox's height centre.
                ' Its Z centre and its depth of DimGenC1 + DimGenD1 make it start at local Z
                ' DimGenA1/1.5, where UpperBox ends.
                Dim translation As New Vector((-(DimPnlW.Value * 1.05 - DimPnlH.Value - DimPnlH.Value / 2.0)) / 2.0, DimH_LU2.Value - DimH_U.Value * 3.0 / 2.0 - DimH_U.Value / 2.0, DimGenA1.Value / 1.5 + (DimGenC1.Value + DimGenD1.Value) / 2.0)
                Dim eulerAngles As New Vector(0, 0, 0)
                spxMat = GetTransformationMatrix(translation, eulerAngles)
                spxMat = parentMatrix * spxMat

                'All my geomtery starts at the origin and is then transformed.
                sgh.SetActiveMatrix(New Matrix4X4())

                Dim geom As Geometry3d

                Dim points As New System.Collections.ObjectModel.Collection(Of Position)
                ' Height is 3*DimH_U - DimPnlH/2 (0.332486 with the defaults), half of DimPnlH
                ' shorter than UpperBox.
                points.Add(New Position(0, -(DimH_U.Value * 3.0 - DimPnlH.Value / 2.0) / 2.0, (-DimGenC1.Value + (-DimGenD1.Value)) / 2.0, False))
                points.Add(New Position(0, (DimH_U.Value * 3.0 - DimPnlH.Value / 2.0) / 2.0, (-DimGenC1.Value + (-DimGenD1.Value)) / 2.0, False))
                points.Add(New Position(0, (DimH_U.Value * 3.0 - DimPnlH.Value / 2.0) / 2.0, (DimGenC1.Value + (DimGenD1.Value)) / 2.0, False))
                points.Add(New Position(0, -(DimH_U.Value * 3.0 - DimPnlH.Value / 2.0) / 2.0, (DimGenC1.Value + (DimGenD1.Value)) / 2.0, False))
                points.Add(New Position(0, -(DimH_U.Value * 3.0 - DimPnlH.Value / 2.0) / 2.0, (-DimGenC1.Value + (-DimGenD1.Value)) / 2.0, False))

                ' With the defaults the guard and the length are 0.5835396 - 0.259842 = 0.3236976.
                ' With DimPnlW 0.2 and DimPnlH 0.2 they give 0.21 - 0.3 < 0, so UpperBox2 is
                ' skipped while LowerBox (0.21 wide) is still built.
                geom = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimPnlW.Value * 1.05 - DimPnlH.Value - DimPnlH.Value / 2.0, True)
                geom.Transform(spxMat)

                SimplePhysical.Outputs("UpperBox2") = geom
            End If

        Catch ex As Exception
            ' Throw with no argument rethrows the caught exception unchanged, so a failure in any
            ' block stops the blocks after it and reaches the caller.
            Throw
        End Try
    End Sub

#End Region

#Region "Evaluate"

    ''' <summary>
    ''' Creates or updates the non-graphic outputs. It caches the occurrence, then handles the datum
    ''' point and each cable port with the same rule, and finally calls EvaluateWeightCG.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must come first: every port Create and Evaluate method below reads _equipment for
            ' the part number and the placement matrix.
            _equipment = CType(Occurrence, Equipment)

            ' An output the user has deleted is not recreated; its whole block, including
            ' CanDeleteIndependently, is skipped.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' With no object yet, the output is created, and creation also runs the matching
                ' Evaluate. An existing object is re-placed only while the user does not control
                ' its behaviour, so user edits survive later evaluations.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Read after any creation, so a new object gets the flag from its own current
                ' state; the output can be deleted on its own only when the user controls it.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Each port repeats the datum point pattern with its own Create and Evaluate pair; the
            ' blocks follow the output indices, so CablePort10 comes right after CablePort1.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not CablePort10.HasBeenDeletedByUser Then
                If CablePort10.Output Is Nothing Then
                    CablePort10.Output = CreateCablePort10()
                ElseIf Not IsBehaviorControlledByUser(CablePort10.Output) Then
                    EvaluateCablePort10(CablePort10.Output)
                End If
                CablePort10.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort10.Output)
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

            If Not CablePort5.HasBeenDeletedByUser Then
                If CablePort5.Output Is Nothing Then
                    CablePort5.Output = CreateCablePort5()
                ElseIf Not IsBehaviorControlledByUser(CablePort5.Output) Then
                    EvaluateCablePort5(CablePort5.Output)
                End If
                CablePort5.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort5.Output)
            End If

            If Not CablePort6.HasBeenDeletedByUser Then
                If CablePort6.Output Is Nothing Then
                    CablePort6.Output = CreateCablePort6()
                ElseIf Not IsBehaviorControlledByUser(CablePort6.Output) Then
                    EvaluateCablePort6(CablePort6.Output)
                End If
                CablePort6.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort6.Output)
            End If

            If Not CablePort7.HasBeenDeletedByUser Then
                If CablePort7.Output Is Nothing Then
                    CablePort7.Output = CreateCablePort7()
                ElseIf Not IsBehaviorControlledByUser(CablePort7.Output) Then
                    EvaluateCablePort7(CablePort7.Output)
                End If
                CablePort7.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort7.Output)
            End If

            If Not CablePort8.HasBeenDeletedByUser Then
                If CablePort8.Output Is Nothing Then
                    CablePort8.Output = CreateCablePort8()
                ElseIf Not IsBehaviorControlledByUser(CablePort8.Output) Then
                    EvaluateCablePort8(CablePort8.Output)
                End If
                CablePort8.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort8.Output)
            End If

            If Not CablePort9.HasBeenDeletedByUser Then
                If CablePort9.Output Is Nothing Then
                    CablePort9.Output = CreateCablePort9()
                ElseIf Not IsBehaviorControlledByUser(CablePort9.Output) Then
                    EvaluateCablePort9(CablePort9.Output)
                End If
                CablePort9.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort9.Output)
            End If

            ' Runs after every output block and is passed the occurrence; the handler in this
            ' class has an empty body.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            ' Rethrows unchanged, so a failure in one port stops the ports after it and skips
            ' EvaluateWeightCG.
            Throw
        End Try

    End Sub

#End Region

#Region "Ports and Aspects"

#Region "Create/Evaluate CablePort1"

    ''' <summary>
    ''' Creates port number 1 on the equipment, labelled with the part's number, then runs
    ''' EvaluateCablePort1 on it, so creation and later updates share one placement routine.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort1(resultObj)
        Return resultObj
    End Function

    ''' <summary>
    ''' Places an existing or new port 1 from the current inputs and the equipment's matrix.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        ' The placement type is set on every evaluation, not only at creation.
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' With the defaults, Y = -0.023368 - 0.118364 = -0.141732 and Z = 1.064006 -
        ' 0.173228/1.325 = 0.9332698. Ports 1, 5, 6, 7, 8, 9 and 10 share this height and differ
        ' only in X and Y.
        Dim translation As New Vector(0, -DimL_LU.Value - DimGenB1.Value, (DimPnlH2.Value + DimPnlH.Value * 2.0) - (DimPnlH.Value / 1.325))
        ' π/2 about Y: as traced in GetTransformationMatrix, the local X axis becomes (0, 0, -1),
        ' so the port normal points along the equipment's -Z before _equipment.Matrix is applied.
        Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
        ' The equipment matrix is on the left, so the local offset and rotation are taken in the
        ' equipment frame and follow the equipment when it moves or turns.
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        ' Origin gives the port position and XAxis its normal. Ports never use the parentMatrix
        ' frame, so their offsets are written directly in equipment axes.
        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate CablePort10"

    ''' <summary>
    ''' Same construction as CreateCablePort1, with port number 10.
    ''' </summary>
    Private Function CreateCablePort10() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 10, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort10.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort10(resultObj)
        Return resultObj
    End Function

    Private Sub EvaluateCablePort10(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Port 10 sits at X = -DimGenE1 (-0.12954 with the default), in the same row as port 1 at
        ' X = 0 and port 6 at X = +DimGenE1.
        Dim translation As New Vector(-DimGenE1.Value, -DimL_LU.Value - DimGenB1.Value, (DimPnlH2.Value + DimPnlH.Value * 2.0) - (DimPnlH.Value / 1.325))
        Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate CablePort2"

    Private Function CreateCablePort2() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort2.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort2(resultObj)
        Return resultObj
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Ports 2, 3 and 4 keep zero rotation, so their normal is the equipment's own X axis. X is
        ' half the UpperBox2 width expression, 0.1618488 with the defaults. Z starts from
        ' -(DimPnlH2 + 2*DimPnlH)/2, the same offset as parentTranslation, then climbs the stacked
        ' heights plus DimGenD1 to 0.874395.
        Dim translation As New Vector(((DimPnlW.Value * 1.05 - DimPnlH.Value - DimPnlH.Value / 2.0) / 2), (-DimL_LU.Value - DimGenA1.Value), (-(DimPnlH2.Value + DimPnlH.Value * 2.0) / 2) + DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value + DimGenD1.Value)
        Dim eulerAngles As New Vector(0, 0, 0)
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate CablePort3"

    Private Function CreateCablePort3() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort3.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort3(resultObj)
        Return resultObj
    End Function

    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Port 3 matches port 2 except that its Y uses DimGenC1 instead of DimGenA1 (-0.188468
        ' versus -0.094742 with the defaults).
        Dim translation As New Vector(((DimPnlW.Value * 1.05 - DimPnlH.Value - DimPnlH.Value / 2.0) / 2), (-DimL_LU.Value - DimGenC1.Value), ((-(DimPnlH2.Value + DimPnlH.Value * 2.0) / 2) + DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value + DimGenD1.Value))
        Dim eulerAngles As New Vector(0, 0, 0)
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate CablePort4"

    Private Function CreateCablePort4() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort4.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort4(resultObj)
        Return resultObj
    End Function

    Private Sub EvaluateCablePort4(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Port 4 uses DimGenB1 for Y and replaces +DimGenD1 in Z with -(DimGenD1 -
        ' DimPnlPltDep/3). That gives Z = 0.820547 with the defaults, 0.053848 below ports 2 and
        ' 3.
        Dim translation As New Vector(((DimPnlW.Value * 1.05 - DimPnlH.Value - DimPnlH.Value / 2.0) / 2), (-DimL_LU.Value - DimGenB1.Value), ((-(DimPnlH2.Value + DimPnlH.Value * 2.0) / 2) + DimPnlH.Value + DimPnlH2.Value + DimH_LU.Value + DimH_U.Value - (DimGenD1.Value - DimPnlPltDep.Value / 3.0)))
        Dim eulerAngles As New Vector(0, 0, 0)
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate CablePort5"

    Private Function CreateCablePort5() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort5.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort5(resultObj)
        Return resultObj
    End Function

    Private Sub EvaluateCablePort5(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Port 5 pairs +DimGenF1 (0.089154) with the DimGenC1 row; port 9 mirrors it at -DimGenF1.
        Dim translation As New Vector(DimGenF1.Value, (-DimL_LU.Value - DimGenC1.Value), (DimPnlH2.Value + DimPnlH.Value * 2.0) - (DimPnlH.Value / 1.325))
        Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate CablePort6"

    Private Function CreateCablePort6() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort6.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort6(resultObj)
        Return resultObj
    End Function

    Private Sub EvaluateCablePort6(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Port 6 is the +DimGenE1 end of the DimGenB1 row, opposite port 10.
        Dim translation As New Vector(DimGenE1.Value, (-DimL_LU.Value - DimGenB1.Value), (DimPnlH2.Value + DimPnlH.Value * 2.0) - (DimPnlH.Value / 1.325))
        Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate CablePort7"

    Private Function CreateCablePort7() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 7, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort7.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort7(resultObj)
        Return resultObj
    End Function

    Private Sub EvaluateCablePort7(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Ports 7 and 8 form the DimGenA1 row at ±DimGenF1, with Y = -0.094742 using the defaults.
        Dim translation As New Vector(DimGenF1.Value, (-DimL_LU.Value - DimGenA1.Value), (DimPnlH2.Value + DimPnlH.Value * 2.0) - (DimPnlH.Value / 1.325))
        Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate CablePort8"

    Private Function CreateCablePort8() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 8, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort8.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort8(resultObj)
        Return resultObj
    End Function

    Private Sub EvaluateCablePort8(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim translation As New Vector(-DimGenF1.Value, (-DimL_LU.Value - DimGenA1.Value), (DimPnlH2.Value + DimPnlH.Value * 2.0) - (DimPnlH.Value / 1.325))
        Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate CablePort9"

    Private Function CreateCablePort9() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 9, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort9.Output

        Dim resultObj As BusinessObject = port
        EvaluateCablePort9(resultObj)
        Return resultObj
    End Function

    Private Sub EvaluateCablePort9(ByVal businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Mirror of port 5 in X, on the same DimGenC1 row.
        Dim translation As New Vector(-DimGenF1.Value, (-DimL_LU.Value - DimGenC1.Value), (DimPnlH2.Value + DimPnlH.Value * 2.0) - (DimPnlH.Value / 1.325))
        Dim eulerAngles As New Vector(0, 1.5707963267948966, 0)
        Dim computedMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        port.Location = computedMatrix.Origin
        port.NormalVector = computedMatrix.XAxis

    End Sub

#End Region

#Region "Create/Evaluate Datumpoint1"

    ''' <summary>
    ''' Creates the datum shape at the local origin under the output name DatumPoint1, then
    ''' evaluates it the same way the ports are evaluated.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        ' Create a new datum point at the specified location
        Dim datumPosition As New Position(0, 0, 0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), datumPosition, False)

        Dim resultobj As BusinessObject = shape
        EvaluateDatumPoint1(resultobj)
        Return resultobj
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim point1 As GenericShape = DirectCast(businessObject, GenericShape)

        ' Evaluate a new datum point at the specified location
        Dim datumPosition As New Position(0, 0, 0)
        ' Places the datum at the origin relative to the parent on every evaluation, so it depends
        ' on no dimension input.
        SetChildPositonRelativeToParent(point1, datumPosition)
    End Sub

#End Region

#End Region

#Region "Weight And CG"

    ''' <summary>
    ''' Wrapper over Math.Atan that returns radians in the open range -π/2 to π/2; for example,
    ''' ArcTan(1) = π/4.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        'returns the arctangent of d
        Return Math.Atan(d)

    End Function

    ''' <summary>
    ''' Private record that copies the values of a PipePortDef into plain public fields, filled in
    ''' by its constructor.
    ''' </summary>
    Private Class PipingPort

        'Declare fields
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

        'Instantiate a PipingPort object given a PipePortDef
        Public Sub New(ByVal pipePortDef As PipePortDef)
            ' Enumeration values are widened to Long with CType; the other members are copied as
            ' they come from the definition.
            EndPractice = CType(pipePortDef.EndPractice, Long)
            EndPreparation = CType(pipePortDef.EndPreparation, Long)
            EndStandard = CType(pipePortDef.EndStandard, Long)
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take the definition's offset and depth only for
            ' termination class 5 and are zero for any other class. FlangeProjectionOrSocketOffset
            ' and SeatingOrGrooveOrSocketDepth keep the raw values in every case.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            FlowDirection = CType(pipePortDef.FlowDirection, Long)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is split into its numeric size and its unit string.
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
    ''' Implements ICustomWeightCG; EvaluateAssembly calls it last with the occurrence, and its body
    ''' performs no work.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region

End Class
