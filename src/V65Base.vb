' Builds a parametric solid model of a pole-mounted fixture: a base plate, a base box, two stacked
' poles with four gussets, and an arm that carries a cylindrical head with two hinges.
' ConstructOutputs reads the catalog dimension inputs and writes named solids into the Physical
' aspect, and EvaluateAssembly creates or re-places a datum point and a cable port. Every
' placement goes through GetTransformationMatrix, which turns a translation and three Euler angles
' into a 4x4 matrix. Shared parent frames (the top of the base box, the top of the pole, the
' tilted arm) are built once and left-multiplied onto each part's own matrix. Most parts are
' emitted only when their governing dimension is positive or DimTopHat is nonzero, so the set of
' outputs varies. EvaluateAssembly must set _equipment before the cable port helpers run, because
' they read its part number and matrix.
Imports System
Imports System.Collections.ObjectModel
Imports System.Collections
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' The set of outputs ConstructOutputs writes depends on the inputs, which matches VariableOutputs:
''' DimTopHat = 0, for instance, leaves out ArmLower, Arm, Hat and both hinges.
''' </summary>
<CacheOption(CacheOptionType.NonCached), VariableOutputs(),
SymbolVersionAttribute("1.0.0.0")>
Public Class V65Base
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Set from Me.Occurrence at the start of EvaluateAssembly; CreateCablePort1 and
    ''' EvaluateCablePort1 read its Part and Matrix, so they must only run after that assignment.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Each input attribute gives the input's position, its catalog name, a description and a
    ''' default value; ConstructOutputs and EvaluateCablePort1 read the current values through
    ''' .Value.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimAPDia", "Adjustable Pole Diameter", 0.0381)>
    Public DimAPDia As InputDouble
    <InputDouble(3, "DimArmWid", "Arm Width", 0.088646)>
    Public DimArmWid As InputDouble
    <InputDouble(4, "DimBaseL", "Base Length", 0.2286)>
    Public DimBaseL As InputDouble
    <InputDouble(5, "DimBaseT", "Base Thickness", 0.0508)>
    Public DimBaseT As InputDouble
    <InputDouble(6, "DimBaseW", "Base Width", 0.2286)>
    Public DimBaseW As InputDouble
    <InputDouble(7, "DimBPDia", "Bottom Pole Diameter", 0.0508)>
    Public DimBPDia As InputDouble
    <InputDouble(8, "DimBPLen", "Bottom Pole Length", 1.64592)>
    Public DimBPLen As InputDouble
    ''' <summary>
    ''' Used directly as an Euler angle in radians, negated, in TransformationMatrix6, so it tilts
    ''' the arm, hat and hinges together about the local Y axis at the top of ArmLower.
    ''' </summary>
    <InputDouble(9, "DimTHatAngle", "Top Hat Angle", 0.0)>
    Public DimTHatAngle As InputDouble
    <InputDouble(10, "DimTHatDep", "Top Hat Depth", 0.045212)>
    Public DimTHatDep As InputDouble
    <InputDouble(11, "DimTHatWid", "Top Hat Width", 0.295148)>
    Public DimTHatWid As InputDouble
    <InputDouble(12, "DimHeadDia", "Head Diameter", 0.258572)>
    Public DimHeadDia As InputDouble
    <InputDouble(13, "DimHToPole", "Head to Pole Center", 0.24765)>
    Public DimHToPole As InputDouble
    <InputDouble(14, "DimLFLen", "Light Fixture Length", 0.407162)>
    Public DimLFLen As InputDouble
    ''' <summary>
    ''' The catalog names of this input and the next two carry a B (DimBPlateW, DimBPlateT,
    ''' DimBPlateL) that the field names drop; the code refers only to the fields.
    ''' </summary>
    <InputDouble(15, "DimBPlateW", "Plate Width", 0.3556)>
    Public DimPlateW As InputDouble
    <InputDouble(16, "DimBPlateT", "Plate Thickness", 0.0127)>
    Public DimPlateT As InputDouble
    <InputDouble(17, "DimBPlateL", "Plate Length", 0.3556)>
    Public DimPlateL As InputDouble
    ''' <summary>
    ''' Acts as an on/off switch: any nonzero value, not just the default 1.0, emits ArmLower, Arm,
    ''' Hat and the two hinges, and 0 suppresses all five.
    ''' </summary>
    <InputDouble(18, "DimTopHat", "Top Hat", 1.0)>
    Public DimTopHat As InputDouble
    <InputDouble(19, "DimAPLen", "Adjustable Pole Length", 1.09728)>
    Public DimAPLen As InputDouble
    ''' <summary>
    ''' Radians about Z, applied in TransformationMatrix5, so it turns everything mounted at the
    ''' pole top around the pole axis.
    ''' </summary>
    <InputDouble(20, "DimPoleRot", "Pole Rotation Angle", 0.0)>
    Public DimPoleRot As InputDouble

    ''' <summary>
    ''' These two assembly outputs are not drawn in ConstructOutputs; EvaluateAssembly creates them
    ''' or re-places them.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.NotAvailable)>
    Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.NotOperational)>
    Public CablePort1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    ''' <summary>
    ''' ConstructOutputs stores every solid under a string name in this aspect's Outputs collection.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returns a placement matrix from Euler angles in radians plus a translation, where
    ''' eulerAngles.X, Y and Z feed the psi, phi and theta half-angles. Entries 0-2, 4-6 and 8-10
    ''' hold the images of the local X, Y and Z axes, and entries 12-14 hold the translation. Worked
    ''' example: angles (0, -π/2, 0) give qw = 0.7071, qy = -0.7071 and qx = qz = 0, so entry 2 = 1
    ''' and entry 8 = -1, which means local X goes to +Z. That turn stands the X-extruded base box
    ''' and plate upright.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        ' Each axis angle enters as half its value because a quaternion for a turn by a uses
        ' cos(a/2) and sin(a/2).
        Dim cphi2 As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim sphi2 As Double = Math.Sin(eulerAngles.Y / 2.0)
        Dim ctht2 As Double = Math.Cos(eulerAngles.Z / 2.0)
        Dim stht2 As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim cpsi2 As Double = Math.Cos(eulerAngles.X / 2.0)
        Dim spsi2 As Double = Math.Sin(eulerAngles.X / 2.0)

        ' qw, qx, qy and qz are the scalar and the X, Y and Z parts of the unit quaternion for
        ' that rotation. The entries below are the quaternion-to-matrix expansion, so they
        ' must stay consistent with one another or the result is no longer a pure rotation.
        Dim cphi2ctht2 As Double = cphi2 * ctht2
        Dim sphi2stht2 As Double = sphi2 * stht2
        Dim qx As Double = spsi2 * cphi2ctht2 - cpsi2 * sphi2stht2
        Dim qy As Double = cpsi2 * sphi2 * ctht2 + spsi2 * cphi2 * stht2
        Dim qz As Double = cpsi2 * cphi2 * stht2 - spsi2 * sphi2 * ctht2
        Dim qw As Double = cpsi2 * cphi2ctht2 + spsi2 * sphi2stht2


        Dim CenterMatrix As Matrix4X4 = New Matrix4X4()

        CenterMatrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        CenterMatrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        CenterMatrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        ' Entries 3, 7 and 11 are 0 and entry 15 is 1, so the matrix stays affine with no
        ' projective part.
        CenterMatrix.SetIndexValue(3, 0)
        CenterMatrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        CenterMatrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        CenterMatrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        CenterMatrix.SetIndexValue(7, 0)
        CenterMatrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        CenterMatrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        CenterMatrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        CenterMatrix.SetIndexValue(11, 0)
        ' The translation is not rotated by these angles, so a point maps as
        ' rotate-then-translate: an offset of (0.5, 0, 0) with a 90° Z turn still lands at x =
        ' 0.5, not y = 0.5.
        CenterMatrix.SetIndexValue(12, translation.X)
        CenterMatrix.SetIndexValue(13, translation.Y)
        CenterMatrix.SetIndexValue(14, translation.Z)
        CenterMatrix.SetIndexValue(15, 1)

        Return CenterMatrix

    End Function

    ''' <summary>
    ''' Each solid is built as a profile or primitive about the local origin and then placed with
    ''' Transform using parentFrame * localMatrix, parent left-most, so the local placement happens
    ''' inside the parent frame. The reused frames are TransformationMatrix2 (identity), 3 and 4
    ''' (top of the base box turned +45° and -45° about Z), 5 (top of the adjustable pole turned by
    ''' DimPoleRot) and 6 (top of ArmLower tilted by DimTHatAngle). Each frame must be computed
    ''' before the parts that use it, and TransformationMatrix is overwritten for every part.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try

            Dim geomFactory As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            Dim collectionPt As System.Collections.ObjectModel.Collection(Of Position)
            Dim iGeom3D As Geometry3d
            Dim vectors As System.Collections.ObjectModel.Collection(Of Position)

            'variable declarations

            Dim TransformationMatrix As New Matrix4X4
            Dim TransformationMatrix2 As New Matrix4X4
            Dim TransformationMatrix3 As New Matrix4X4
            Dim TransformationMatrix4 As New Matrix4X4
            Dim TransformationMatrix5 As New Matrix4X4
            Dim TransformationMatrix6 As New Matrix4X4


            Dim Vector2 As Vector
            Dim Vector3 As Vector


            ' The adjustable pole starts at Z = DimBPLen, the top of the bottom pole; by default
            ' 1.64592 + 1.09728 puts its top at 2.7432, the height TransformationMatrix5 uses.
            If DimAPLen.Value > 0 Then

                Vector2 = New Vector(0.0, 0.0, DimBPLen.Value)
                ' ArcTan(1) is π/4, so ArcTan(1) * -2 is a -π/2 turn about Y, the same turn the
                ' bottom pole uses.
                Vector3 = New Vector(0.0, ArcTan(1) * -2, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)

                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                iGeom3D = geomFactory.CreateCylinder(OccurrenceConnection, DimAPDia.Value / 2, DimAPLen.Value)
                iGeom3D.Transform(TransformationMatrix)
                SimplePhysical.Outputs("AdjustablePole") = iGeom3D

            End If

            ' Zero translation and zero angles give qw = 1 and qx = qy = qz = 0, so
            ' TransformationMatrix2 is the identity and the products with it below leave the local
            ' matrix unchanged.
            Vector2 = New Vector(0.0, 0.0, 0.0)
            Vector3 = New Vector(0.0, 0.0, 0.0)
            TransformationMatrix2 = GetTransformationMatrix(Vector2, Vector3)

            If DimBaseT.Value > 0 Then

                ' Lifting by DimPlateT sets the box on the plate. The profile lies in local YZ and
                ' is extruded along +X by DimBaseT, and the -π/2 Y turn maps that extrusion to +Z,
                ' so the box spans Z = 0.0127 to 0.0635 by default.
                Vector2 = New Vector(0.0, 0.0, DimPlateT.Value)
                Vector3 = New Vector(0.0, ArcTan(1) * -2, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix2 * TransformationMatrix
                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                ' Five points, with the last equal to the first, close the rectangle for
                ' LineString3d. The box is centred on the pole axis, with DimBaseL along Y and
                ' DimBaseW along the axis that local Z turns into.
                collectionPt.Add(New Position(0.0,
                                              -DimBaseL.Value / 2,
                                              -DimBaseW.Value / 2, False))
                collectionPt.Add(New Position(0.0,
                                              DimBaseL.Value / 2,
                                              -DimBaseW.Value / 2, False))
                collectionPt.Add(New Position(0.0,
                                              DimBaseL.Value / 2, DimBaseW.Value / 2, False))
                collectionPt.Add(New Position(0.0,
                                              -DimBaseL.Value / 2, DimBaseW.Value / 2, False))
                collectionPt.Add(New Position(0.0,
                                              -DimBaseL.Value / 2, -DimBaseW.Value / 2, False))

                iGeom3D = New Projection3d(New LineString3d(collectionPt), New Vector(1, 0, 0), DimBaseT.Value, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix)
                ' Assigning to Outputs by name emits the solid; a name whose If is skipped is not
                ' written on this run.
                SimplePhysical.Outputs("BaseBox") = iGeom3D

            End If

            'Baseplate
            If DimPlateT.Value > 0 Then

                ' The plate starts at Z = 0 with the same upright turn, so its top at DimPlateT is
                ' exactly where BaseBox begins.
                Vector2 = New Vector(0.0, 0.0, 0.0)
                Vector3 = New Vector(0.0, ArcTan(1) * -2, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix2 * TransformationMatrix
                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                collectionPt.Add(New Position(0.0,
                                              -DimPlateW.Value / 2,
                                              -DimPlateL.Value / 2, False))
                collectionPt.Add(New Position(0.0,
                                              DimPlateW.Value / 2,
                                              -DimPlateL.Value / 2, False))
                collectionPt.Add(New Position(0.0,
                                              DimPlateW.Value / 2, DimPlateL.Value / 2, False))
                collectionPt.Add(New Position(0.0,
                                              -DimPlateW.Value / 2, DimPlateL.Value / 2, False))
                collectionPt.Add(New Position(0.0,
                                              -DimPlateW.Value / 2, -DimPlateL.Value / 2, False))

                iGeom3D = New Projection3d(New LineString3d(collectionPt), New Vector(1, 0, 0), DimPlateT.Value, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix)
                SimplePhysical.Outputs("Baseplate") = iGeom3D

            End If




            ' The bottom pole is placed at the origin with no translation, using radius DimBPDia /
            ' 2 and length DimBPLen.
            If DimBPLen.Value > 0 Then

                Vector2 = New Vector(0.0, 0.0, 0.0)
                Vector3 = New Vector(0.0, ArcTan(1) * -2, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)

                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                iGeom3D = geomFactory.CreateCylinder(OccurrenceConnection, DimBPDia.Value / 2, DimBPLen.Value)
                iGeom3D.Transform(TransformationMatrix)
                SimplePhysical.Outputs("BottomPole") = iGeom3D

            End If

            ' TransformationMatrix3 sits at the top face of the base box (DimPlateT + DimBaseT,
            ' 0.0635 by default) and turns π/4 about Z, so Brace1 and Brace2 share one diagonal.
            ' TransformationMatrix4 below uses -π/4 for the other diagonal.
            Vector2 = New Vector(0.0, 0.0, DimPlateT.Value + DimBaseT.Value)
            Vector3 = New Vector(0.0, 0.0, ArcTan(1) * 1)
            TransformationMatrix3 = GetTransformationMatrix(Vector2, Vector3)

            ' The flag is fixed at True, so this brace is built whatever the inputs are.
            Dim XBrace1Flag As Boolean = True
            If XBrace1Flag Then
                ' The X offset is 0.0381 beyond the pole radius, which gives -0.0635 with the
                ' default 0.0508 diameter.
                Vector2 = New Vector(-0.0381 - DimBPDia.Value * 0.5, 0.0, 0.0)
                Vector3 = New Vector(0.0, ArcTan(1) * -2, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix3 * TransformationMatrix
                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                vectors = New System.Collections.ObjectModel.Collection(Of Position)

                ' The top outline at height 0.127 is a 0.00254 by 0.00254 square at one end, while
                ' the bottom outline at 0 is 0.00254 by 0.0762; ruling between them gives a thin
                ' tapered gusset.
                vectors.Add(New Position(0.00127, -0.0381, 0.127))
                vectors.Add(New Position(-0.00127, -0.0381, 0.127))
                vectors.Add(New Position(-0.00127, -0.03556, 0.127))
                vectors.Add(New Position(0.00127, -0.03556, 0.127))
                vectors.Add(New Position(0.00127, -0.0381, 0.127))

                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                collectionPt.Add(New Position(0.00127, -0.0381, 0.0))
                collectionPt.Add(New Position(-0.00127, -0.0381, 0.0))
                collectionPt.Add(New Position(-0.00127, 0.0381, 0.0))
                collectionPt.Add(New Position(0.00127, 0.0381, 0.0))
                collectionPt.Add(New Position(0.00127, -0.0381, 0.0))

                iGeom3D = New Ruled3d(New LineString3d(vectors), New LineString3d(collectionPt), True)

                ' This fixed axis permutation is the right-hand operand, so it reorients the
                ' gusset in its own local frame before TransformationMatrix places it; swapping
                ' the operands would permute the already placed result instead.
                Dim vectorMatrix As Matrix4X4 = New Matrix4X4(New Double() {0, 1, 0, 0,
                                      0, 0, 1, 0,
                                      1, 0, 0, 0,
                                      0, 0, 0, 1}, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix * vectorMatrix)

                SimplePhysical.Outputs("Brace1") = iGeom3D
            End If

            Dim XBrace2Flag As Boolean = True
            If XBrace2Flag Then
                ' Brace2 mirrors Brace1. The X offset is the same value negated (+0.0635 by
                ' default), and the X angle ArcTan(1) * 4 = π adds a half turn, which puts the
                ' gusset on the opposite side of the pole.
                Vector2 = New Vector(-(-0.0381 - DimBPDia.Value * 0.5), 0.0, 0.0)
                Vector3 = New Vector(ArcTan(1) * 4, ArcTan(1) * -2, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix3 * TransformationMatrix
                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                vectors = New System.Collections.ObjectModel.Collection(Of Position)

                vectors.Add(New Position(0.00127, -0.0381, 0.127))
                vectors.Add(New Position(-0.00127, -0.0381, 0.127))
                vectors.Add(New Position(-0.00127, -0.03556, 0.127))
                vectors.Add(New Position(0.00127, -0.03556, 0.127))
                vectors.Add(New Position(0.00127, -0.0381, 0.127))

                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                collectionPt.Add(New Position(0.00127, -0.0381, 0.0))
                collectionPt.Add(New Position(-0.00127, -0.0381, 0.0))
                collectionPt.Add(New Position(-0.00127, 0.0381, 0.0))
                collectionPt.Add(New Position(0.00127, 0.0381, 0.0))
                collectionPt.Add(New Position(0.00127, -0.0381, 0.0))

                iGeom3D = New Ruled3d(New LineString3d(vectors), New LineString3d(collectionPt), True)

                Dim vectorMatrix As Matrix4X4 = New Matrix4X4(New Double() {0, 1, 0, 0,
                                      0, 0, 1, 0,
                                      1, 0, 0, 0,
                                      0, 0, 0, 1}, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix * vectorMatrix)
                SimplePhysical.Outputs("Brace2") = iGeom3D
            End If

            ' Same as TransformationMatrix3 but turned -π/4, which places Brace3 and Brace4 on the
            ' diagonal at right angles to Brace1 and Brace2.
            Vector2 = New Vector(0.0, 0.0, DimPlateT.Value + DimBaseT.Value)
            Vector3 = New Vector(0.0, 0.0, ArcTan(1) * -1)
            TransformationMatrix4 = GetTransformationMatrix(Vector2, Vector3)

            Dim XBrace3Flag As Boolean = True
            If XBrace3Flag Then
                Vector2 = New Vector(-0.0381 - DimBPDia.Value * 0.5, 0.0, 0.0)
                Vector3 = New Vector(0.0, ArcTan(1) * -2, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix4 * TransformationMatrix
                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                vectors = New System.Collections.ObjectModel.Collection(Of Position)

                vectors.Add(New Position(0.00127, -0.0381, 0.127))
                vectors.Add(New Position(-0.00127, -0.0381, 0.127))
                vectors.Add(New Position(-0.00127, -0.03556, 0.127))
                vectors.Add(New Position(0.00127, -0.03556, 0.127))
                vectors.Add(New Position(0.00127, -0.0381, 0.127))

                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                collectionPt.Add(New Position(0.00127, -0.0381, 0.0))
                collectionPt.Add(New Position(-0.00127, -0.0381, 0.0))
                collectionPt.Add(New Position(-0.00127, 0.0381, 0.0))
                collectionPt.Add(New Position(0.00127, 0.0381, 0.0))
                collectionPt.Add(New Position(0.00127, -0.0381, 0.0))

                iGeom3D = New Ruled3d(New LineString3d(vectors), New LineString3d(collectionPt), True)

                Dim vectorMatrix As Matrix4X4 = New Matrix4X4(New Double() {0, 1, 0, 0,
                                      0, 0, 1, 0,
                                      1, 0, 0, 0,
                                      0, 0, 0, 1}, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix * vectorMatrix)

                SimplePhysical.Outputs("Brace3") = iGeom3D
            End If

            Dim XBrace4Flag As Boolean = True
            If XBrace4Flag Then
                Vector2 = New Vector(-(-0.0381 - DimBPDia.Value * 0.5), 0.0, 0.0)
                Vector3 = New Vector(ArcTan(1) * 4, ArcTan(1) * -2, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix4 * TransformationMatrix
                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                vectors = New System.Collections.ObjectModel.Collection(Of Position)

                vectors.Add(New Position(0.00127, -0.0381, 0.127))
                vectors.Add(New Position(-0.00127, -0.0381, 0.127))
                vectors.Add(New Position(-0.00127, -0.03556, 0.127))
                vectors.Add(New Position(0.00127, -0.03556, 0.127))
                vectors.Add(New Position(0.00127, -0.0381, 0.127))

                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                collectionPt.Add(New Position(0.00127, -0.0381, 0.0))
                collectionPt.Add(New Position(-0.00127, -0.0381, 0.0))
                collectionPt.Add(New Position(-0.00127, 0.0381, 0.0))
                collectionPt.Add(New Position(0.00127, 0.0381, 0.0))
                collectionPt.Add(New Position(0.00127, -0.0381, 0.0))

                iGeom3D = New Ruled3d(New LineString3d(vectors), New LineString3d(collectionPt), True)

                Dim vectorMatrix As Matrix4X4 = New Matrix4X4(New Double() {0, 1, 0, 0,
                                      0, 0, 1, 0,
                                      1, 0, 0, 0,
                                      0, 0, 0, 1}, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix * vectorMatrix)

                SimplePhysical.Outputs("Brace4") = iGeom3D

            End If

            ' TransformationMatrix5 is the frame at the pole top, Z = DimBPLen + DimAPLen, turned
            ' DimPoleRot about Z. It is built even when DimAPLen is 0, and then it sits at the top
            ' of the bottom pole.
            Vector2 = New Vector(0.0, 0.0, DimBPLen.Value + DimAPLen.Value)
            Vector3 = New Vector(0.0, 0.0, DimPoleRot.Value)
            TransformationMatrix5 = GetTransformationMatrix(Vector2, Vector3)

            'Arm Lower
            If DimTopHat.Value <> 0 Then

                ' The profile's half-height h = (DimTHatDep / 3 + DimTHatDep) / 2 is two thirds of
                ' DimTHatDep, and lifting by h rests the block on the pole top. Starting at X =
                ' -0.030607 and extruding 0.061214, which is twice that, centres the block on the
                ' pole. With the defaults, h = 0.030141 and the block is 0.060283 tall.
                Vector2 = New Vector(-0.0306070, 0.0, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2)
                Vector3 = New Vector(0.0, 0.0, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix5 * TransformationMatrix

                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                collectionPt.Add(New Position(0.0, -DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                collectionPt.Add(New Position(0.0, DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                collectionPt.Add(New Position(0.0, DimArmWid.Value / 2, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                collectionPt.Add(New Position(0.0, -DimArmWid.Value / 2, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                collectionPt.Add(New Position(0.0, -DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))

                iGeom3D = New Projection3d(New LineString3d(collectionPt), New Vector(1, 0, 0), 0.061214, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix)

                SimplePhysical.Outputs("ArmLower") = iGeom3D

            End If

            ' TransformationMatrix6 sits on top of ArmLower (Z = 4/3 DimTHatDep, 0.060283 by
            ' default) at its -X edge, X = -0.030607. It is tilted by -DimTHatAngle about Y, so
            ' the arm, hat and hinges pivot together about that edge.
            Vector2 = New Vector(-0.0306070, 0.0, DimTHatDep.Value + DimTHatDep.Value / 3)
            Vector3 = New Vector(0.0, -DimTHatAngle.Value, 0.0)
            TransformationMatrix6 = GetTransformationMatrix(Vector2, Vector3)

            'Arm
            If DimHToPole.Value + 0.030607 > 0 And DimTopHat.Value <> 0 Then

                ' Dropping by half the depth places the arm's DimArmWid by DimTHatDep profile
                ' between DimTHatDep / 3 and 4/3 DimTHatDep above the pole top, flush with the top
                ' of ArmLower.
                Vector2 = New Vector(0.0, 0.0, -DimTHatDep.Value / 2)
                Vector3 = New Vector(0.0, 0.0, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                ' The chain is T5 * T6 * local, so the local offset is taken in the tilted arm
                ' frame and the tilt is taken in the pole-top frame; changing the order moves the
                ' pivot.
                TransformationMatrix = TransformationMatrix6 * TransformationMatrix
                TransformationMatrix = TransformationMatrix5 * TransformationMatrix

                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                collectionPt.Add(New Position(0.0, -DimArmWid.Value / 2, -DimTHatDep.Value / 2, False))
                collectionPt.Add(New Position(0.0, DimArmWid.Value / 2, -DimTHatDep.Value / 2, False))
                collectionPt.Add(New Position(0.0, DimArmWid.Value / 2, DimTHatDep.Value / 2, False))
                collectionPt.Add(New Position(0.0, -DimArmWid.Value / 2, DimTHatDep.Value / 2, False))
                collectionPt.Add(New Position(0.0, -DimArmWid.Value / 2, -DimTHatDep.Value / 2, False))

                ' The extrusion length is the same DimHToPole + 0.030607 that the If tests, so
                ' only a positive length reaches Projection3d. Starting from X = -0.030607, the
                ' untilted arm ends at X = DimHToPole.
                iGeom3D = New Projection3d(New LineString3d(collectionPt), New Vector(1, 0, 0), DimHToPole.Value + 0.030607, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix)
                SimplePhysical.Outputs("Arm") = iGeom3D
            End If

            'Hat
            If DimTHatDep.Value > 0 And DimTopHat.Value <> 0 Then

                ' The head sits at the arm's far end, X = DimHToPole + 0.030607 in the tilted
                ' frame (0.278257 by default, which lands at DimHToPole from the pole axis when
                ' the tilt is 0). The Y angle is +π/2, unlike the poles' -π/2: with qy = qw =
                ' 0.7071, entry 2 is -1, so local X maps to -Z.
                Vector2 = New Vector(DimHToPole.Value + 0.030607, 0.0, 0.0)
                Vector3 = New Vector(0.0, ArcTan(1) * 2, 0.0)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix6 * TransformationMatrix
                TransformationMatrix = TransformationMatrix5 * TransformationMatrix

                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                iGeom3D = geomFactory.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, DimTHatDep.Value)
                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix)

                SimplePhysical.Outputs("Hat") = iGeom3D
            End If

            If DimTopHat.Value <> 0 Then

                ' Each hinge base sits at 0.99 of the head radius to one side (±0.127993 by
                ' default) and 3/4 DimTHatDep below the arm frame, since DimTHatDep / 4 -
                ' DimTHatDep = -3/4 DimTHatDep. HingeUpper1 and HingeUpper2 take opposite quarter
                ' turns about Z.
                Vector2 = New Vector(DimHToPole.Value + 0.030607, DimHeadDia.Value / 2 * 0.99, DimTHatDep.Value / 4 - DimTHatDep.Value)
                Vector3 = New Vector(0.0, 0.0, ArcTan(1) * 2)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix6 * TransformationMatrix
                TransformationMatrix = TransformationMatrix5 * TransformationMatrix

                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                vectors = New System.Collections.ObjectModel.Collection(Of Position)

                ' The profile height, (DimTHatWid - DimHeadDia) / 2 plus 1% of the head radius,
                ' adds back what the 0.99 offset took off, so the two lengths add to DimTHatWid /
                ' 2: 0.127993 + 0.019581 = 0.147574 by default. The top outline is 0.0254 by
                ' 0.00635, and the bottom outline is 0.0254 by DimTHatDep / 2.
                vectors.Add(New Position(0.0127, -DimTHatDep.Value / 4, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                vectors.Add(New Position(-0.0127, -DimTHatDep.Value / 4, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                vectors.Add(New Position(-0.0127, 0.00635 - DimTHatDep.Value / 2 / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                vectors.Add(New Position(0.0127, 0.00635 - DimTHatDep.Value / 2 / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                vectors.Add(New Position(0.0127, -DimTHatDep.Value / 4, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))

                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                collectionPt.Add(New Position(0.0127, -DimTHatDep.Value / 2 / 2, 0.0))
                collectionPt.Add(New Position(-0.0127, -DimTHatDep.Value / 2 / 2, 0.0))
                collectionPt.Add(New Position(-0.0127, DimTHatDep.Value / 2 / 2, 0.0))
                collectionPt.Add(New Position(0.0127, DimTHatDep.Value / 2 / 2, 0.0))
                collectionPt.Add(New Position(0.0127, -DimTHatDep.Value / 2 / 2, 0.0))

                iGeom3D = New Ruled3d(New LineString3d(vectors), New LineString3d(collectionPt), True)

                Dim vectorMatrix As Matrix4X4 = New Matrix4X4(New Double() {0, 1, 0, 0,
                                      0, 0, 1, 0,
                                      1, 0, 0, 0,
                                      0, 0, 0, 1}, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix * vectorMatrix)

                SimplePhysical.Outputs("HingeUpper1") = iGeom3D
            End If

            If DimTopHat.Value <> 0 Then

                ' Mirror of HingeUpper1: the Y offset and the Z angle are negated, and everything
                ' else is the same.
                Vector2 = New Vector(DimHToPole.Value + 0.030607, -DimHeadDia.Value / 2 * 0.99, DimTHatDep.Value / 4 - DimTHatDep.Value)
                Vector3 = New Vector(0.0, 0.0, -ArcTan(1) * 2)
                TransformationMatrix = GetTransformationMatrix(Vector2, Vector3)
                TransformationMatrix = TransformationMatrix6 * TransformationMatrix
                TransformationMatrix = TransformationMatrix5 * TransformationMatrix

                'Create Geometry
                geomFactory.SetActiveMatrix(New Matrix4X4)
                vectors = New System.Collections.ObjectModel.Collection(Of Position)

                vectors.Add(New Position(0.0127, -DimTHatDep.Value / 4, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                vectors.Add(New Position(-0.0127, -DimTHatDep.Value / 4, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                vectors.Add(New Position(-0.0127, 0.00635 - DimTHatDep.Value / 2 / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                vectors.Add(New Position(0.0127, 0.00635 - DimTHatDep.Value / 2 / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                vectors.Add(New Position(0.0127, -DimTHatDep.Value / 4, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))

                collectionPt = New System.Collections.ObjectModel.Collection(Of Position)

                collectionPt.Add(New Position(0.0127, -DimTHatDep.Value / 2 / 2, 0.0))
                collectionPt.Add(New Position(-0.0127, -DimTHatDep.Value / 2 / 2, 0.0))
                collectionPt.Add(New Position(-0.0127, DimTHatDep.Value / 2 / 2, 0.0))
                collectionPt.Add(New Position(0.0127, DimTHatDep.Value / 2 / 2, 0.0))
                collectionPt.Add(New Position(0.0127, -DimTHatDep.Value / 2 / 2, 0.0))

                iGeom3D = New Ruled3d(New LineString3d(vectors), New LineString3d(collectionPt), True)

                Dim vectorMatrix As Matrix4X4 = New Matrix4X4(New Double() {0, 1, 0, 0,
                                      0, 0, 1, 0,
                                      1, 0, 0, 0,
                                      0, 0, 0, 1}, True)

                'apply the transformation to the geometry
                iGeom3D.Transform(TransformationMatrix * vectorMatrix)

                SimplePhysical.Outputs("HingeUpper2") = iGeom3D
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the two assembly outputs in step with the inputs. Each output is skipped once the user
    ''' has deleted it, created when it does not exist yet, and otherwise re-placed only while the
    ''' system still controls its behaviour.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            'Get the equipment object 
            _equipment = CType(Me.Occurrence, Equipment)

            If DatumPoint1.HasBeenDeletedByUser = False Then
                'Create the custom datum shape output
                If DatumPoint1.Output Is Nothing Then
                    ' Each Create method evaluates its new object itself, so the Else branch only
                    ' handles outputs that already exist.
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    ' If a user moves the input that drive this output then the system takes control of the output if the Behavior control is 'Rule Controlled'
                    If Not Me.IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        ' Skipped when the user controls the output, so a position the user set is
                        ' kept.
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' If a user moves the input that drive this output then the user controls the output if the Behavior control is 'Independently Controlled'
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Relies on _equipment being assigned above: CreateCablePort1 reads its part number,
            ' and EvaluateCablePort1 reads its matrix.
            If CablePort1.HasBeenDeletedByUser = False Then
                'Create or retrieve the cable port output
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    ' If a user moves the input that drive this output then the system takes control of the output if the Behavior control is 'Rule Controlled'
                    If Not Me.IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                ' If a user moves the input that drive this output then the user controls the output if the Behavior control is 'Independently Controlled'
                CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Evaluate Custom Weight and CG
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' Method to create the GenericCablePort object.
    Private Function CreateCablePort1() As BusinessObject
        'Create at the output position.
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        ' The port is made as port 1 of the equipment under its part number and is placed by
        ' EvaluateCablePort1 before it is returned, so a newly created port always comes back
        ' already placed.
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = cablePort

        EvaluateCablePort1(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Places the cable port at local Y = -0.1143, which is half the default DimBaseL of 0.2286,
    ''' and Z = DimPlateT + DimBaseT / 2 (0.0381 by default), the mid-height of the base box. The
    ''' -π/2 Z turn makes the port's X axis (0, -1, 0), pointing out of that face.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.FromReferenceGeometry
        Dim translation As Vector = New Vector(0, -0.1143, DimPlateT.Value + DimBaseT.Value * 0.5)
        Dim eulerAngles As Vector = New Vector(0.0, 0.0, ArcTan(1) * -2)
        ' Left-multiplying by _equipment.Matrix moves the local placement into world coordinates,
        ' so Location and NormalVector follow the equipment wherever it is placed.
        Dim transformationMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(translation, eulerAngles)
        cablePort.Location = transformationMatrix.Origin
        cablePort.NormalVector = transformationMatrix.XAxis
    End Sub


    ' Method to create the datum point shape.
    Private Function CreateDatumPoint1() As BusinessObject
        Dim location1 As Position = New Position(0.0, 0.0, 0.0)

        ' The datum shape is created at the local origin on the centre aspect, pointing along +X,
        ' and EvaluateDatumPoint1 then fixes it at that origin relative to its parent.
        Dim genericShape1 As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Center, AxisDirection.XAxisPlus, location1, False)

        Dim businessObject As BusinessObject = genericShape1
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim genericShape1 As GenericShape = CType(businessObject, GenericShape)
        ' Each re-evaluation under system control puts the shape back at the parent's origin.
        Dim location1 As Position = New Position(0.0, 0.0, 0.0)
        SetChildPositonRelativeToParent(genericShape1, location1)

    End Sub

    ''' <summary>
    ''' Math.Atan(1) is π/4, so the multiples used above are π/4, π/2 (× 2) and π (× 4).
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ArcTan = Math.Atan(d)
    End Function

    '
    ' METHODS FOR PROCESSING A CUSTOM WEIGHT CENTER OF GRAVITY:
    '
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

    ''' <summary>
    ''' Holds a flat copy of a PipePortDef's end, flange, liner, schedule and termination values in
    ''' public fields.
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
            ' For TerminationClass 5, FlangeProjection and SeatingDepth take the def's combined
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth; for any other class
            ' both are 0. The combined fields themselves are always copied as they are.
            If (pipePortDef.TerminationClass = 5) Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0.0
                SeatingDepth = 0.0
            End If
            FlowDirection = CType(pipePortDef.FlowDirection, Long)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal diameter is split into its numeric size and its units string.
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
