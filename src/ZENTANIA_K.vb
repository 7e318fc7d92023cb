' Builds a parametric equipment symbol from a catalog part and thirteen length inputs.
' ConstructOutputs turns those lengths into boxes, cylinders and trapezoids in the physical
' aspect, and skips each shape whose governing size is not positive. EvaluateAssembly runs as its
' own pass: it caches the occurrence as Equipment, then creates or refreshes six cable ports and
' one datum point. The port methods read that cached equipment, so they must not run before it is
' set. Every placement comes from GetTransformationMatrix, and the port offsets repeat the conduit
' cylinder offsets so that ports sit on the drawn conduits.
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports SP = Ingr.SP3D

''' <summary>
''' The class attributes mark the symbol as having variable outputs and give its version and cache
''' option. The outputs and aspect below are declared through attributes on public fields, not built
''' in code.
''' </summary>
<VariableOutputs> <SymbolVersion("1.0.0.0")> <CacheOption(CType(4, CacheOptionType))> _
Public Class ZENTANIA_K
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    ''' <summary>
    ''' Assigned at the start of EvaluateAssembly by casting Occurrence. Every CreateCablePort
    ''' method reads its Part.PartNumber and every EvaluateCablePort method reads its Matrix, so
    ''' none of them can run before that assignment.
    ''' </summary>
    Private _equipment As Equipment

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Inputs"

    ''' <summary>
    ''' Input index 1 is the catalog part. The length inputs use indices 2 to 14 in declaration
    ''' order, and each attribute gives index, name, description and default value.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As SP.Common.Middle.InputCatalogPart
    ''' <summary>
    ''' A is used almost only together with B, as the difference A - B and as B - (A - B), which is
    ''' 2B - A. With the defaults, A - B = 0.041148 and 2B - A = 1.012952.
    ''' </summary>
    <InputDouble(2, "DimA", "A", 1.095248)> _
    Public DimA As InputDouble
    ''' <summary>
    ''' B sets the conduit cylinder length and the Z offset of ±B/2 shared by the conduit cylinders
    ''' and the cable ports. It also enters the back box and front trapezoid height through 2B - A.
    ''' </summary>
    <InputDouble(3, "DimB", "B", 1.0541)> _
    Public DimB As InputDouble
    ''' <summary>
    ''' C scales most Z offsets and face sizes on the front side, always as fixed fractions such as
    ''' 0.125, 0.15 or 0.375 of C.
    ''' </summary>
    <InputDouble(4, "DimC", "C", 1.08331)> _
    Public DimC As InputDouble
    ''' <summary>
    ''' D spaces the mount boxes in Y. Each mount group puts its boxes around Y = D/2, and two of
    ''' the group placements shift by -D.
    ''' </summary>
    <InputDouble(5, "DimD", "D", 0.3048)> _
    Public DimD As InputDouble
    ''' <summary>
    ''' E and F give widths in Y. Several sizes use half their difference, (F - E)/2, which is
    ''' 0.035687 with the defaults.
    ''' </summary>
    <InputDouble(6, "DimE", "E", 0.44831)> _
    Public DimE As InputDouble
    <InputDouble(7, "DimF", "F", 0.519684)> _
    Public DimF As InputDouble
    <InputDouble(8, "DimG", "G", 0.32512)> _
    Public DimG As InputDouble
    <InputDouble(9, "DimJ", "J", 0.0762)> _
    Public DimJ As InputDouble
    ''' <summary>
    ''' K and L place the three conduit cylinders and the six cable ports: X at -K (or -K + V) and Y
    ''' at 0 or ±L.
    ''' </summary>
    <InputDouble(10, "DimK", "K", 0.08255)> _
    Public DimK As InputDouble
    <InputDouble(11, "DimL", "L", 0.0762)> _
    Public DimL As InputDouble
    ''' <summary>
    ''' Most X offsets are negative fractions of M, so the body grows toward -X as M grows. The
    ''' label here is "G", the same as DimG's.
    ''' </summary>
    <InputDouble(12, "DimM", "G", 0.273812)> _
    Public DimM As InputDouble
    ''' <summary>
    ''' P is added to -B/2 to give the Z of the switch cylinder and of the second front trapezoid.
    ''' </summary>
    <InputDouble(13, "DimP", "P", 0.507238)> _
    Public DimP As InputDouble
    ''' <summary>
    ''' V is added to -K only for the centre conduit (ConduitCylinder1) and for cable ports 3 and 4,
    ''' which moves them along X relative to the two outer conduits.
    ''' </summary>
    <InputDouble(14, "DimV", "Conduit Entry Vertical Distance", 0.031242)> _
    Public DimV As InputDouble

#End Region

#Region "Outputs"

    ''' <summary>
    ''' The datum point output is created and re-evaluated in EvaluateAssembly through
    ''' CreateDatumPoint1 and EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' The six cable port outputs follow one pattern. Output N is created by CreateCablePortN and
    ''' re-placed by EvaluateCablePortN, with N as the port index passed to CablePort.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort3 As AssemblyOutput
    <AssemblyOutput(5, "CablePort4")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort4 As AssemblyOutput
    <AssemblyOutput(6, "CablePort5")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort5 As AssemblyOutput
    <AssemblyOutput(7, "CablePort6")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort6 As AssemblyOutput

#End Region

#Region "Aspect"
    ''' <summary>
    ''' ConstructOutputs stores each solid in this aspect under a fixed name. A name whose guard
    ''' fails gets no entry on that run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))> _
    Public SimplePhysical As AspectDefinition

#End Region


    ''' <summary>
    ''' Converts a translation and X, Y, Z angles in radians into a 4x4 transform. It forms a unit
    ''' quaternion from the half-angle sines and cosines, expands that into the 3x3 rotation block,
    ''' and stores the translation in indices 12 to 14. It returns Object, so every caller casts the
    ''' result with DirectCast or CType. With all angles 0, the quaternion is W = 1 and X = Y = Z =
    ''' 0, so the rotation block is the identity.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' Half angles are needed because a rotation quaternion for angle θ holds sin(θ/2) and
        ' cos(θ/2). Each axis gets its own pair before they are combined.
        Dim sy As Double = Sin(eulerAngles.Y / 2)
        Dim cy As Double = Cos(eulerAngles.Y / 2)

        Dim sz As Double = Sin(eulerAngles.Z / 2)
        Dim cz As Double = Cos(eulerAngles.Z / 2)

        Dim sx As Double = Sin(eulerAngles.X / 2)
        Dim cx As Double = Cos(eulerAngles.X / 2)

        ' X_, Y_, Z_ and W_ are the quaternion parts. For angles (0, PI, 0): sy = 1, cz = 1, cx = 1
        ' and the rest are 0, so Y_ = 1 and X_ = Z_ = W_ = 0.
        Dim cycz = cy * cz
        Dim sysz = sy * sz
        ' These four lines use the common yaw-pitch-roll product of the three single-axis
        ' quaternions. Every call in this class sets at most one angle to a nonzero value, so the
        ' order of combination never changes a result here.
        Dim X_ = sx * cycz - cx * sysz
        Dim Y_ = cx * sy * cz + sx * cy * sz
        Dim Z_ = cx * cy * sz - sx * sy * cz
        Dim W_ = cx * cycz + sx * sysz

        'We will create a transformation matrix from the above quaternion
        Dim transformationMatrix As New Matrix4X4
        ' Standard quaternion-to-matrix expansion. For angles (0, PI/2, 0), X_ = Z_ = 0 and W_ =
        ' Y_ = 0.7071, which makes indices 0 to 2 equal (0, 0, -1), index 5 equal 1 and indices 8
        ' to 10 equal (1, 0, 0). For (0, PI, 0), the diagonal becomes (-1, 1, -1), which flips the
        ' signs of X and Z.
        transformationMatrix.SetIndexValue(0, W_ * W_ + X_ * X_ - Y_ * Y_ - Z_ * Z_)
        transformationMatrix.SetIndexValue(1, 2 * X_ * Y_ + 2 * W_ * Z_)
        transformationMatrix.SetIndexValue(2, 2 * X_ * Z_ - 2 * W_ * Y_)
        ' Indices 3, 7 and 11 stay 0 and index 15 is 1. That keeps the matrix affine, so the
        ' translation in 12 to 14 is applied unchanged and is not scaled.
        transformationMatrix.SetIndexValue(3, 0)
        transformationMatrix.SetIndexValue(4, 2 * X_ * Y_ - 2 * W_ * Z_)
        transformationMatrix.SetIndexValue(5, W_ * W_ - X_ * X_ + Y_ * Y_ - Z_ * Z_)
        transformationMatrix.SetIndexValue(6, 2 * Y_ * Z_ + 2 * W_ * X_)
        transformationMatrix.SetIndexValue(7, 0)
        transformationMatrix.SetIndexValue(8, 2 * X_ * Z_ + 2 * W_ * Y_)
        transformationMatrix.SetIndexValue(9, 2 * Y_ * Z_ - 2 * W_ * X_)
        transformationMatrix.SetIndexValue(10, W_ * W_ - X_ * X_ - Y_ * Y_ + Z_ * Z_)
        transformationMatrix.SetIndexValue(11, 0)
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(15, 1)
        Return transformationMatrix
    End Function

    ''' <summary>
    ''' Builds every solid in the physical aspect. Each shape is outlined in local coordinates,
    ''' given a placement built from its own translation and rotation, transformed, and stored under
    ''' a fixed name. Each block checks that its length or extrusion size is positive before it
    ''' creates anything.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim geometryHelper As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            Dim t1 As Ingr.SP3D.Common.Middle.Matrix4X4
            Dim t2 As Ingr.SP3D.Common.Middle.Matrix4X4
            Dim transformationMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim t3 As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim t4 As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim t5 As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim t6 As New Ingr.SP3D.Common.Middle.Matrix4X4
            ' Zero translation with zero rotation gives an identity placement. That makes t2
            ' neutral, so in the first group of shapes t1 = t2 * transformationMatrix equals the
            ' shape's own placement.
            Dim origin As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            Dim rotation As New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            t2 = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
            ' The test is on the extrusion length, M * 0.45. A zero or negative M skips the back
            ' box, because a non-positive extrusion has no solid.
            If DimM.Value * 0.4500000000000000 > 0 Then
                Dim translation As Vector
                Dim points As Collection(Of Position)
                ' Combined with the 180° turn about Y, which points the +X extrusion toward -X,
                ' the back box runs from X = -0.05M to -0.5M. With the default M of 0.273812 that
                ' is about -0.0137 to -0.1369.
                translation = New Vector(-DimM.Value * 0.0500000000000000, 0, 0)
                rotation = New Vector(0, PI, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(translation, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                ' The helper's active matrix is reset to a new default matrix before each shape.
                ' The only placement that counts is the explicit Transform call that follows.
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                points = New Collection(Of Position)
                ' The five points trace a closed rectangle in the local YZ plane, and the fifth
                ' point repeats the first to close the loop. Its sizes are E*0.8 by 2B - A, which
                ' is about 0.3586 by 1.0130 with the defaults.
                points.Add(New Position(0, -((DimE.Value * 0.8000000000000000)) / 2, -((DimB.Value - (DimA.Value - DimB.Value))) / 2, False))
                points.Add(New Position(0, ((DimE.Value * 0.8000000000000000)) / 2, -((DimB.Value - (DimA.Value - DimB.Value))) / 2, False))
                points.Add(New Position(0, ((DimE.Value * 0.8000000000000000)) / 2, ((DimB.Value - (DimA.Value - DimB.Value))) / 2, False))
                points.Add(New Position(0, -((DimE.Value * 0.8000000000000000)) / 2, ((DimB.Value - (DimA.Value - DimB.Value))) / 2, False))
                points.Add(New Position(0, -((DimE.Value * 0.8000000000000000)) / 2, -((DimB.Value - (DimA.Value - DimB.Value))) / 2, False))
                Dim geometry As Geometry3d
                ' The closed outline is swept along local +X by M*0.45 to make a box. The
                ' placement applied after this decides where that sweep ends up.
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimM.Value * 0.4500000000000000, True)
                geometry.Transform(t1)
                SimplePhysical.Outputs("BackBox1") = geometry
            End If
            ' The three conduit cylinders all have length B, sit at Z = B/2 and are turned PI/2
            ' about Y. They differ only in X, Y and the size passed to CreateCylinder.
            If DimB.Value > 0 Then
                Dim geometry As Geometry3d
                ' Same offset as CablePort3 (-K + V, 0, B/2), so that port sits on this cylinder.
                origin = New Vector(-DimK.Value + DimV.Value, 0, (DimB.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                ' Passes DimJ/4 as the size, half the DimJ/2 given to the two outer conduit
                ' cylinders.
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimB.Value)
                geometry.Transform(t1)
                SimplePhysical.Outputs("ConduitCylinder1") = geometry
            End If
            If DimB.Value > 0 Then
                Dim geometry As Geometry3d
                ' Same offset as CablePort1 (-K, -L, B/2). CablePort2 uses the same X and Y at Z =
                ' -B/2.
                origin = New Vector(-DimK.Value, -DimL.Value, (DimB.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                geometry.Transform(t1)
                SimplePhysical.Outputs("ConduitCylinder2") = geometry
            End If
            If DimB.Value > 0 Then
                Dim geometry As Geometry3d
                ' Same offset as CablePort5 (-K, L, B/2). CablePort6 uses the same X and Y at Z =
                ' -B/2.
                origin = New Vector(-DimK.Value, DimL.Value, (DimB.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                geometry.Transform(t1)
                SimplePhysical.Outputs("ConduitCylinder3") = geometry
            End If
            ' The four front cylinders need G longer than M. With the defaults their length G - M
            ' is 0.051308, and if G is not greater than M none of them is drawn.
            If DimG.Value - DimM.Value > 0 Then
                Dim geometry As Geometry3d
                ' The four front cylinders share X = -M and Y = L/2 and differ only in Z: 0.125,
                ' 0.2, 0.275 and 0.35 of C, which is about 0.1354, 0.2167, 0.2979 and 0.3792 with
                ' the default C.
                origin = New Vector(-DimM.Value, DimL.Value / 2, (DimC.Value * 0.1250000000000000))
                rotation = New Vector(0, PI, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                geometry.Transform(t1)
                SimplePhysical.Outputs("FrontCylinder1") = geometry
            End If
            If DimG.Value - DimM.Value > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(-DimM.Value, DimL.Value / 2, (DimC.Value * 0.2000000000000000))
                rotation = New Vector(0, PI, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                geometry.Transform(t1)
                SimplePhysical.Outputs("FrontCylinder2") = geometry
            End If
            If DimG.Value - DimM.Value > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(-DimM.Value, DimL.Value / 2, (DimC.Value * 0.2750000000000000))
                rotation = New Vector(0, PI, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                geometry.Transform(t1)
                SimplePhysical.Outputs("FrontCylinder3") = geometry
            End If
            If DimG.Value - DimM.Value > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(-DimM.Value, DimL.Value / 2, (DimC.Value * 0.3500000000000000))
                rotation = New Vector(0, PI, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                geometry.Transform(t1)
                SimplePhysical.Outputs("FrontCylinder4") = geometry
            End If
            Dim isEnclosedTrapezoid As Boolean = True
            Dim geometryTrapezoid As Geometry3d
            Dim origin_Trapezoid As Vector
            ' At X = -0.7M this trapezoid starts where MidBox1 ends: MidBox1 is placed at -0.5M
            ' and extruded 0.2M toward -X. The front cylinders at -M lie a further 0.3M out, which
            ' matches the M*0.3 passed below.
            origin_Trapezoid = New Vector(-DimM.Value * 0.7000000000000000, 0, 0)
            rotation = New Vector(0, PI, 0)
            transformationMatrix = DirectCast(GetTransformationMatrix(origin_Trapezoid, rotation), Matrix4X4)
            t1 = t2 * transformationMatrix
            geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
            ' The four face sizes come from E (0.7E and 0.6E) and from 2B - A (full and 0.9
            ' times), with M*0.3 as the last size. The flag asks for an enclosed solid.
            geometryTrapezoid = geometryHelper.CreateTrapezoid(Me.OccurrenceConnection, (DimE.Value * 0.7000000000000000), (DimB.Value - (DimA.Value - DimB.Value)), (DimE.Value * 0.6000000000000000), ((DimB.Value - (DimA.Value - DimB.Value)) * 0.9000000000000000), ((DimM.Value * 0.3000000000000000)), isEnclosedTrapezoid)
            ' The trapezoid is first passed through a fixed matrix of zeros and ones, which
            ' permutes its coordinate axes. The result is then placed with t1.
            geometryTrapezoid.Transform(t1 * New Ingr.SP3D.Common.Middle.Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("FrontPrism1") = geometryTrapezoid

            Dim isEnclosedTrapezoid1 As Boolean = True
            Dim geometryTrapezoid1 As Geometry3d

            Dim origin_Trapezoid1 As Vector
            ' Y here is F/4 - E/4 - F/2 = -(F + E)/4, about -0.2420 with the defaults. X and Z are
            ' the same as the switch cylinder's origin.
            origin_Trapezoid1 = New Vector((-DimM.Value * 0.5000000000000000) + (DimC.Value * 0.05000000000000000 / 2), DimF.Value / 4 - DimE.Value / 4 - DimF.Value * 0.5000000000000000, (-DimB.Value * 0.5000000000000000) + DimP.Value)
            rotation = New Vector(0, PI, 0)
            transformationMatrix = DirectCast(GetTransformationMatrix(origin_Trapezoid1, rotation), Matrix4X4)
            t1 = t2 * transformationMatrix
            geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
            ' Both widths are (F - E)/2. The two heights are C*0.025 and C*0.05, and the depth is
            ' M*0.5 + C*0.025.
            geometryTrapezoid1 = geometryHelper.CreateTrapezoid(Me.OccurrenceConnection, (DimF.Value / 2 - DimE.Value / 2), (DimC.Value * 0.05000000000000000 / 2), (DimF.Value / 2 - DimE.Value / 2), (DimC.Value * 0.05000000000000000), ((DimM.Value * 0.5000000000000000) + (DimC.Value * 0.02500000000000000)), isEnclosedTrapezoid1)
            geometryTrapezoid1.Transform(t1 * New Ingr.SP3D.Common.Middle.Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("FrontPrism2") = geometryTrapezoid1
            ' The two hinge boxes differ only in the sign of Z (±0.375C). Both are sized M*0.25 by
            ' C*0.15 and extruded M*0.2, so both are skipped together when M is not positive.
            If DimM.Value * 0.2000000000000000 > 0 Then
                Dim translation As Vector
                Dim points As Collection(Of Position)
                ' X = -M/8 - M/2 = -0.625M, about -0.1711 with the default M. Y = F/2 puts the box
                ' on the +Y side.
                translation = New Vector((-DimM.Value * 0.2500000000000000 / 2) - (DimM.Value * 0.5000000000000000), (DimF.Value * 0.5000000000000000), (DimC.Value * 0.3750000000000000))
                ' A -PI/2 turn about Z swings the local +X extrusion into the XY plane. The hinge
                ' boxes therefore extend sideways instead of along the body's X axis.
                rotation = New Vector(0, 0, -(PI / 2))
                transformationMatrix = DirectCast(GetTransformationMatrix(translation, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                points = New Collection(Of Position)
                points.Add(New Position(0, -((DimM.Value * 0.2500000000000000)) / 2, -((DimC.Value * 0.1500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimM.Value * 0.2500000000000000)) / 2, -((DimC.Value * 0.1500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimM.Value * 0.2500000000000000)) / 2, ((DimC.Value * 0.1500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimM.Value * 0.2500000000000000)) / 2, ((DimC.Value * 0.1500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimM.Value * 0.2500000000000000)) / 2, -((DimC.Value * 0.1500000000000000)) / 2, False))
                Dim geometry As Geometry3d
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimM.Value * 0.2000000000000000, True)
                geometry.Transform(t1)
                SimplePhysical.Outputs("HingeBox1") = geometry
            End If
            If DimM.Value * 0.2000000000000000 > 0 Then
                Dim translation As Vector
                Dim points As Collection(Of Position)
                translation = New Vector((-DimM.Value * 0.2500000000000000 / 2) - (DimM.Value * 0.5000000000000000), (DimF.Value * 0.5000000000000000), (-DimC.Value * 0.3750000000000000))
                rotation = New Vector(0, 0, -(PI / 2))
                transformationMatrix = DirectCast(GetTransformationMatrix(translation, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                points = New Collection(Of Position)
                points.Add(New Position(0, -((DimM.Value * 0.2500000000000000)) / 2, -((DimC.Value * 0.1500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimM.Value * 0.2500000000000000)) / 2, -((DimC.Value * 0.1500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimM.Value * 0.2500000000000000)) / 2, ((DimC.Value * 0.1500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimM.Value * 0.2500000000000000)) / 2, ((DimC.Value * 0.1500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimM.Value * 0.2500000000000000)) / 2, -((DimC.Value * 0.1500000000000000)) / 2, False))
                Dim geometry As Geometry3d
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimM.Value * 0.2000000000000000, True)
                geometry.Transform(t1)
                SimplePhysical.Outputs("HingeBox2") = geometry
            End If
            ' The mid box is the full E by C outline extruded 0.2M. Its 180° turn about Y makes it
            ' fill X from -0.5M to -0.7M, between the back box and FrontPrism1.
            If DimM.Value * 0.2000000000000000 > 0 Then
                Dim translation As Vector
                Dim points As Collection(Of Position)
                translation = New Vector(-DimM.Value * 0.5000000000000000, 0, 0)
                rotation = New Vector(0, PI, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(translation, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                points = New Collection(Of Position)
                points.Add(New Position(0, -(DimE.Value / 2), -(DimC.Value / 2), False))
                points.Add(New Position(0, (DimE.Value / 2), -(DimC.Value / 2), False))
                points.Add(New Position(0, (DimE.Value / 2), (DimC.Value / 2), False))
                points.Add(New Position(0, -(DimE.Value / 2), (DimC.Value / 2), False))
                points.Add(New Position(0, -(DimE.Value / 2), -(DimC.Value / 2), False))
                Dim geometry As Geometry3d
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimM.Value * 0.2000000000000000, True)
                geometry.Transform(t1)
                SimplePhysical.Outputs("MidBox1") = geometry
            End If
            ' The guard is the cylinder length, (F - E)/2 + 0.1E. That is 0.035687 + 0.044831 =
            ' 0.080518 with the defaults.
            If ((DimF.Value - DimE.Value) / 2 + DimE.Value * 0.10000000000000001) > 0 Then
                Dim geometry As Geometry3d
                ' X and Z are the same as FrontPrism2's origin. Y = -F/2 with a PI/2 turn about Z.
                origin = New Vector((-DimM.Value * 0.5000000000000000) + (DimC.Value * 0.05000000000000000 / 2), (-DimF.Value * 0.5000000000000000), (-DimB.Value * 0.5000000000000000) + DimP.Value)
                rotation = New Vector(0, 0, PI / 2)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t1 = t2 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimC.Value * 0.05000000000000000) / 2, ((DimF.Value - DimE.Value) / 2 + DimE.Value * 0.10000000000000001))
                geometry.Transform(t1)
                SimplePhysical.Outputs("SwitchCylinder1") = geometry
            End If
            ' From here on, the roles of t1 and t2 are swapped. t1 holds a shared group placement
            ' (X shift -0.025M), and t2 becomes each box's final matrix, t1 times its own
            ' placement.
            t1 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            ' Box1 is extruded by 0.15A - (A - B), so it is drawn only while A - B stays below
            ' 0.15A. With the defaults that is 0.1643 - 0.0411 = 0.1231.
            If DimA.Value * 0.15000000000000001 - (DimA.Value - DimB.Value) > 0 Then
                Dim geometry As Geometry3d
                ' With d = A - B, Box1 sits at Z = B/2 - d/2. Box2 and Box3 sit at Z = A/2 = B/2 +
                ' d/2, exactly one d higher.
                origin = New Vector(0, DimD.Value * 0.5000000000000000, (DimB.Value * 0.5000000000000000) - ((DimA.Value - DimB.Value) / 2))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                ' Box1 is 3d wide in Y and 0.05M thick. With d = 0.041148 it spans D/2 ± 0.0617.
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001 - (DimA.Value - DimB.Value), True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount1Box1") = geometry
            End If
            ' Box2 and Box3 depend only on A, so they can exist even when Box1 is skipped.
            If DimA.Value * 0.15000000000000001 > 0 Then
                Dim geometry As Geometry3d
                ' The Y term reduces to D/2 + d. Box2 is d wide, so it covers D/2 + 0.5d to D/2 +
                ' 1.5d, the outer third of Box1's width.
                origin = New Vector(0, DimD.Value * 0.5000000000000000 - ((DimA.Value - DimB.Value) / 2) + ((DimA.Value - DimB.Value) * 1.5000000000000000), (DimA.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount1Box2") = geometry
            End If
            If DimA.Value * 0.15000000000000001 > 0 Then
                Dim geometry As Geometry3d
                ' Reduces to D/2 - d, the mirror of Box2 about D/2, covering the other outer third
                ' of Box1. With defaults Box2 is at Y = 0.1935 and Box3 at Y = 0.1113.
                origin = New Vector(0, DimD.Value * 0.5000000000000000 + ((DimA.Value - DimB.Value) / 2) - ((DimA.Value - DimB.Value) * 1.5000000000000000), (DimA.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount1Box3") = geometry
            End If
            ' The second mount group repeats the first three boxes. Its group placement adds a -D
            ' shift in Y, which moves the boxes' D/2 centre to -D/2.
            t1 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, 0, 0)), Matrix4X4)
            If DimA.Value * 0.15000000000000001 - (DimA.Value - DimB.Value) > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(0, DimD.Value * 0.5000000000000000, (DimB.Value * 0.5000000000000000) - ((DimA.Value - DimB.Value) / 2))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001 - (DimA.Value - DimB.Value), True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount2Box1") = geometry
            End If
            If DimA.Value * 0.15000000000000001 > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(0, DimD.Value * 0.5000000000000000 - ((DimA.Value - DimB.Value) / 2) + ((DimA.Value - DimB.Value) * 1.5000000000000000), (DimA.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount2Box2") = geometry
            End If
            If DimA.Value * 0.15000000000000001 > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(0, DimD.Value * 0.5000000000000000 + ((DimA.Value - DimB.Value) / 2) - ((DimA.Value - DimB.Value) * 1.5000000000000000), (DimA.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount2Box3") = geometry
            End If
            ' The third group uses a 180° turn about Y in its group placement. That flips the
            ' signs of X and Z for these copies of the same three boxes.
            t1 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, PI, 0)), Matrix4X4)
            If DimA.Value * 0.15000000000000001 - (DimA.Value - DimB.Value) > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(0, DimD.Value * 0.5000000000000000, (DimB.Value * 0.5000000000000000) - ((DimA.Value - DimB.Value) / 2))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001 - (DimA.Value - DimB.Value), True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount3Box1") = geometry
            End If
            If DimA.Value * 0.15000000000000001 > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(0, DimD.Value * 0.5000000000000000 - ((DimA.Value - DimB.Value) / 2) + ((DimA.Value - DimB.Value) * 1.5000000000000000), (DimA.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount3Box2") = geometry
            End If
            If DimA.Value * 0.15000000000000001 > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(0, DimD.Value * 0.5000000000000000 + ((DimA.Value - DimB.Value) / 2) - ((DimA.Value - DimB.Value) * 1.5000000000000000), (DimA.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount3Box3") = geometry
            End If
            ' The fourth group combines the -D shift in Y with the 180° turn about Y. The four
            ' groups cover both signs of Y and both signs of Z.
            t1 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, PI, 0)), Matrix4X4)
            If DimA.Value * 0.15000000000000001 - (DimA.Value - DimB.Value) > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(0, DimD.Value * 0.5000000000000000, (DimB.Value * 0.5000000000000000) - ((DimA.Value - DimB.Value) / 2))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -(((DimA.Value - DimB.Value) * 3)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001 - (DimA.Value - DimB.Value), True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount4Box1") = geometry
            End If
            If DimA.Value * 0.15000000000000001 > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(0, DimD.Value * 0.5000000000000000 - ((DimA.Value - DimB.Value) / 2) + ((DimA.Value - DimB.Value) * 1.5000000000000000), (DimA.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount4Box2") = geometry
            End If
            If DimA.Value * 0.15000000000000001 > 0 Then
                Dim geometry As Geometry3d
                origin = New Vector(0, DimD.Value * 0.5000000000000000 + ((DimA.Value - DimB.Value) / 2) - ((DimA.Value - DimB.Value) * 1.5000000000000000), (DimA.Value * 0.5000000000000000))
                rotation = New Vector(0, PI / 2, 0)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, ((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, ((DimM.Value * 0.0500000000000000)) / 2, False))
                points.Add(New Position(0, -((DimA.Value - DimB.Value)) / 2, -((DimM.Value * 0.0500000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimA.Value * 0.15000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("Mount4Box3") = geometry
            End If
            ' The group placement is reset to the plain X shift of -0.025M before the two side
            ' mount boxes.
            t1 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            If DimE.Value * 0.20000000000000001 > 0 Then
                Dim geometry As Geometry3d
                ' The two side boxes mirror each other in Y at ∓F/2 and turn by +PI/2 and -PI/2
                ' about Z, so each extrudes 0.2E outward from its side.
                origin = New Vector(0, (-DimF.Value * 0.5000000000000000), (DimC.Value * 0.1500000000000000))
                rotation = New Vector(0, 0, PI / 2)
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimM.Value * 0.0500000000000000)) / 2, -((DimC.Value * 0.1000000000000000)) / 2, False))
                points.Add(New Position(0, ((DimM.Value * 0.0500000000000000)) / 2, -((DimC.Value * 0.1000000000000000)) / 2, False))
                points.Add(New Position(0, ((DimM.Value * 0.0500000000000000)) / 2, ((DimC.Value * 0.1000000000000000)) / 2, False))
                points.Add(New Position(0, -((DimM.Value * 0.0500000000000000)) / 2, ((DimC.Value * 0.1000000000000000)) / 2, False))
                points.Add(New Position(0, -((DimM.Value * 0.0500000000000000)) / 2, -((DimC.Value * 0.1000000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimE.Value * 0.20000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("SideMountBox1") = geometry
            End If
            If DimE.Value * 0.20000000000000001 > 0 Then
                Dim geometry As Geometry3d
                ' The +Y copy. The sizes are M*0.05 by C*0.1, and it is drawn under the same E*0.2
                ' guard.
                origin = New Vector(0, DimF.Value * 0.5000000000000000, (DimC.Value * 0.1500000000000000))
                rotation = New Vector(0, 0, -(PI / 2))
                transformationMatrix = DirectCast(GetTransformationMatrix(origin, rotation), Matrix4X4)
                t2 = t1 * transformationMatrix
                geometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -((DimM.Value * 0.0500000000000000)) / 2, -((DimC.Value * 0.1000000000000000)) / 2, False))
                points.Add(New Position(0, ((DimM.Value * 0.0500000000000000)) / 2, -((DimC.Value * 0.1000000000000000)) / 2, False))
                points.Add(New Position(0, ((DimM.Value * 0.0500000000000000)) / 2, ((DimC.Value * 0.1000000000000000)) / 2, False))
                points.Add(New Position(0, -((DimM.Value * 0.0500000000000000)) / 2, ((DimC.Value * 0.1000000000000000)) / 2, False))
                points.Add(New Position(0, -((DimM.Value * 0.0500000000000000)) / 2, -((DimC.Value * 0.1000000000000000)) / 2, False))
                geometry = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimE.Value * 0.20000000000000001, True)
                geometry.Transform(t2)
                SimplePhysical.Outputs("SideMountBox2") = geometry
            End If

            t1 = DirectCast(GetTransformationMatrix(New Vector(0, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t2 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t3 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, 0, 0)), Matrix4X4)
            t4 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, PI, 0)), Matrix4X4)
            t5 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, PI, 0)), Matrix4X4)
            t6 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)

            t1 = DirectCast(GetTransformationMatrix(New Vector(0, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t2 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t3 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, 0, 0)), Matrix4X4)
            t4 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, PI, 0)), Matrix4X4)
            t5 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, PI, 0)), Matrix4X4)
            t6 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)

            t1 = DirectCast(GetTransformationMatrix(New Vector(0, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t2 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t3 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, 0, 0)), Matrix4X4)
            t4 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, PI, 0)), Matrix4X4)
            t5 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, PI, 0)), Matrix4X4)
            t6 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)

            t1 = DirectCast(GetTransformationMatrix(New Vector(0, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t2 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t3 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, 0, 0)), Matrix4X4)
            t4 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, PI, 0)), Matrix4X4)
            t5 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, PI, 0)), Matrix4X4)
            t6 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)

            t1 = DirectCast(GetTransformationMatrix(New Vector(0, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t2 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t3 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, 0, 0)), Matrix4X4)
            t4 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, PI, 0)), Matrix4X4)
            t5 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, PI, 0)), Matrix4X4)
            t6 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)

            t1 = DirectCast(GetTransformationMatrix(New Vector(0, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t2 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
            t3 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, 0, 0)), Matrix4X4)
            t4 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, PI, 0)), Matrix4X4)
            t5 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, (-DimD.Value), 0), New Vector(0, PI, 0)), Matrix4X4)
            t6 = DirectCast(GetTransformationMatrix(New Vector((-DimM.Value * 0.05000000000000000) / 2, 0, 0), New Vector(0, 0, 0)), Matrix4X4)
        Catch e As Exception
            ' A bare Throw rethrows the same exception with its original stack. Callers see the
            ' failure exactly as it was raised.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the datum point and six cable ports in step with the current inputs. Each output is
    ''' created when absent, recomputed when the user has not taken control of it, and left alone
    ''' when the user deleted it. The weight and CG hook is called last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must come first, because every port Create and Evaluate method below reads
            ' _equipment.
            _equipment = DirectCast(Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            ' The same four-step pattern repeats for each output: skip if the user deleted it,
            ' create if there is none, otherwise re-place it unless the user controls its
            ' behavior, and finally allow independent deletion only when the user controls it.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' This follows user control. An output the symbol still drives cannot be deleted
                ' apart from the assembly.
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
            ' EvaluateWeightCG has an empty body, so this call leaves the occurrence unchanged.
            EvaluateWeightCG(Me.Occurrence)
        Catch e As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the port with the part number, index 1, the owning equipment and False. It then
    ''' places the port through EvaluateCablePort1 so that a new port and a refreshed one end up
    ''' with identical placement.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim cablePortBO As BusinessObject = port
        EvaluateCablePort1(cablePortBO)
        Return cablePortBO
    End Function

    ''' <summary>
    ''' Places cable port 1 at local (-K, -L, B/2) with a PI/2 turn about Y, expressed in world
    ''' coordinates through the equipment matrix.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal portObject As BusinessObject)
        Dim port As CablePort = CType(portObject, CablePort)
        ' The placement type is set on every evaluation, not only at creation, so a refreshed port
        ' always gets the same type again.
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim origin As Vector
        Dim rotation As Vector
        origin = New Vector(-DimK.Value, -DimL.Value, (DimB.Value * 0.5000000000000000))
        rotation = New Vector(0, PI / 2, 0)
        ' The equipment matrix is multiplied by the local placement, so the port follows any move
        ' or rotation of the equipment.
        Dim localMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
        ' The port location is the origin of the combined matrix. Its X axis is the PI/2-about-Y
        ' axis carried into world space, and that becomes the port normal.
        port.Location = localMatrix.Origin
        port.NormalVector = localMatrix.XAxis
    End Sub

    Private Function CreateCablePort2() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim cablePortBO As BusinessObject = port
        EvaluateCablePort2(cablePortBO)
        Return cablePortBO
    End Function

    Private Sub EvaluateCablePort2(ByVal portObject As BusinessObject)
        Dim port As CablePort = CType(portObject, CablePort)
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim origin As Vector
        Dim rotation As Vector
        ' Same X and Y as port 1 but at Z = -B/2, the opposite side in Z from ConduitCylinder2's
        ' origin.
        origin = New Vector(-DimK.Value, -DimL.Value, (-DimB.Value * 0.5000000000000000))
        rotation = New Vector(0, PI / 2, 0)
        Dim localMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
        port.Location = localMatrix.Origin
        port.NormalVector = localMatrix.XAxis
    End Sub

    Private Function CreateCablePort3() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort3.Output
        Dim cablePortBO As BusinessObject = port
        EvaluateCablePort3(cablePortBO)
        Return cablePortBO
    End Function

    Private Sub EvaluateCablePort3(ByVal portObject As BusinessObject)
        Dim port As CablePort = CType(portObject, CablePort)
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim origin As Vector
        Dim rotation As Vector
        ' Port 3 uses the centre conduit's offset, with V added to -K, at Z = B/2.
        origin = New Vector((-DimK.Value + DimV.Value), 0, (DimB.Value * 0.5000000000000000))
        rotation = New Vector(0, PI / 2, 0)
        Dim localMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
        port.Location = localMatrix.Origin
        port.NormalVector = localMatrix.XAxis
    End Sub

    Private Function CreateCablePort4() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort4.Output
        Dim cablePortBO As BusinessObject = port
        EvaluateCablePort4(cablePortBO)
        Return cablePortBO
    End Function

    Private Sub EvaluateCablePort4(ByVal portObject As BusinessObject)
        Dim port As CablePort = CType(portObject, CablePort)
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim origin As Vector
        Dim rotation As Vector
        ' The centre conduit offset at Z = -B/2.
        origin = New Vector((-DimK.Value + DimV.Value), 0, (-DimB.Value * 0.5000000000000000))
        rotation = New Vector(0, PI / 2, 0)
        Dim localMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
        port.Location = localMatrix.Origin
        port.NormalVector = localMatrix.XAxis
    End Sub

    Private Function CreateCablePort5() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort5.Output
        Dim cablePortBO As BusinessObject = port
        EvaluateCablePort5(cablePortBO)
        Return cablePortBO
    End Function

    Private Sub EvaluateCablePort5(ByVal portObject As BusinessObject)
        Dim port As CablePort = CType(portObject, CablePort)
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim origin As Vector
        Dim rotation As Vector
        ' Port 5 is on the +L side, matching ConduitCylinder3's origin at Z = B/2.
        origin = New Vector(-DimK.Value, DimL.Value, (DimB.Value * 0.5000000000000000))
        rotation = New Vector(0, PI / 2, 0)
        Dim localMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
        port.Location = localMatrix.Origin
        port.NormalVector = localMatrix.XAxis
    End Sub

    Private Function CreateCablePort6() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort6.Output
        Dim cablePortBO As BusinessObject = port
        EvaluateCablePort6(cablePortBO)
        Return cablePortBO
    End Function

    Private Sub EvaluateCablePort6(ByVal portObject As BusinessObject)
        Dim port As CablePort = CType(portObject, CablePort)
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim origin As Vector
        Dim rotation As Vector
        ' The +L side at Z = -B/2, mirroring port 5 in Z.
        origin = New Vector(-DimK.Value, DimL.Value, (-DimB.Value * 0.5000000000000000))
        rotation = New Vector(0, PI / 2, 0)
        Dim localMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
        port.Location = localMatrix.Origin
        port.NormalVector = localMatrix.XAxis
    End Sub

    ''' <summary>
    ''' The datum shape is created at the local origin through the base class, then passed through
    ''' the same evaluate step used when refreshing it.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim originPoint As Position = New Position(0, 0, 0)
        Dim datumPoint As GenericShape = MyBase.CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), originPoint, False)
        Dim datumPointBO As BusinessObject = datumPoint
        EvaluateDatumPoint1(datumPointBO)
        Return datumPointBO
    End Function

    ''' <summary>
    ''' Re-sets the datum to the parent's origin on each evaluation, so it stays at local (0, 0, 0)
    ''' whatever the inputs are.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal shapeObject As BusinessObject)
        Dim datumPoint As GenericShape = CType(shapeObject, GenericShape)
        Dim originPoint As Position = New Position(0, 0, 0)
        MyBase.SetChildPositonRelativeToParent(datumPoint, originPoint)
    End Sub

    ''' <summary>
    ''' Thin wrapper over Math.Atan, returning an angle in radians for any finite input.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Atan(d)
    End Function

    ''' <summary>
    ''' Required by ICustomWeightCG. The body is empty, so no weight or centre of gravity is set
    ''' here.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub
#Region "Custom"
    ''' <summary>
    ''' Copies the fields of a PipePortDef into plain public fields. Only the two projection and
    ''' seating values are adjusted on the way in.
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
        ''' Most fields are copied one-to-one from portDef. FlangeProjection and SeatingDepth depend
        ''' on TerminationClass as the inline note explains.
        ''' </summary>
        Public Sub New(ByVal portDef As PipePortDef)
            EndPractice = portDef.EndPractice
            EndPreparation = portDef.EndPreparation
            EndStandard = portDef.EndStandard
            FlangeOrHubOutsideDiameter = portDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = portDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = portDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = portDef.FlangeProjectionOrSocketOffset
            'flangeProjection and SeatingDepth is only applicable for AdvancedSocketWelded; 
            'for other termination types it should be passed as ZEROs 
            '(as it will overlap with SeatingOrGrooveOrSocketDepth and cause failure of MfgBevel)
            If portDef.TerminationClass = 5 Then 'ADVANCED_SOCKET_WELDED
                FlangeProjection = portDef.FlangeProjectionOrSocketOffset
                SeatingDepth = portDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            FlowDirection = portDef.FlowDirection
            ID = portDef.Id
            LinerThicknessAtFaceOfFlange = portDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = portDef.LinerThicknessAtInsideDiameter
            ' The nominal size is split into its numeric size and its unit string, so both have to
            ' be read together to interpret NPD.
            NPD = portDef.NPD.Size
            NPDUnitType = portDef.NPD.Units
            PipingInsideDiameter = portDef.PipingInsideDiameter
            PipingOutsideDiameter = portDef.PipingOutsideDiameter
            PipingPointBasis = portDef.PipingPointBasis
            PortIndex = portDef.PortIndex
            PressureRating = portDef.PressureRating
            RaisedFaceOrSocketDiameter = portDef.RaisedFaceOrSocketDiameter
            RatingPractice = portDef.RatingPractice
            ReinforcedWallThickness = portDef.ReinforcedWallThickness
            SchedulePractice = portDef.SchedulePractice
            ScheduleThickness = portDef.ScheduleThickness
            SeatingOrGrooveOrSocketDepth = portDef.SeatingOrGrooveOrSocketDepth
            TerminationClass = portDef.TerminationClass
            TerminationSubClass = portDef.TerminationSubClass
            WallThicknessOrGrooveSetback = portDef.WallThicknessOrGrooveSetback
        End Sub
    End Class
#End Region
End Class
