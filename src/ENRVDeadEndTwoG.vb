' Builds a parametric equipment symbol. ConstructOutputs turns nine dimension inputs into boxes,
' octagonal prisms and cylinders in the physical aspect, and EvaluateAssembly creates or refreshes
' a datum point and one cable port. Every solid is drawn in a local frame and then placed by a 4x4
' matrix from GetTransformationMatrix, which turns a translation and three Euler angles into a
' transform. Shared matrices are multiplied into whole groups so they move together: a body
' offset, a tilted cap frame and an X shift for a second copy. EvaluateAssembly must store the
' occurrence as the equipment before the port helpers run, because they read it. A nested class
' copies pipe port definition values into plain fields.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' ConstructOutputs adds each solid only when its guard size is positive, so the set of physical
''' outputs this cached class produces can differ from one set of inputs to another.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class ENRVDeadEndTwoG : Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
#Region "Private Fields"
    ''' <summary>
    ''' Set from the occurrence at the start of EvaluateAssembly. CreateCablePort1 and
    ''' EvaluateCablePort1 read its part and matrix, so they must not run before that assignment.
    ''' </summary>
    Private _equipment As Equipment
#End Region
#Region "Inputs"
    ''' <summary>
    ''' Inputs are numbered in order: the catalog part is input 1 and the nine dimensions follow as
    ''' inputs 2 to 10. Each dimension carries a name, a description and the default value used in
    ''' the worked numbers below.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Bolt diameter sets the size of every bolt cylinder. The default 0.00873125 gives the first
    ''' two bolts radius 0.004365625, and the later corner bolts radius BD*1.2/2 = 0.00523875 and
    ''' length BD/1.5 ≈ 0.00582.
    ''' </summary>
    <InputDouble(2, "DimENR_BD", "Bolt Diameter", 0.00873125)> _
    Public DimENR_BD As InputDouble
    ''' <summary>
    ''' CBW drives most widths through the product CBW*2.6666. With the default 0.0333375 that
    ''' product is about 0.0889, which is the X extent of Body2 and Body3 and the base of the cap,
    ''' hinge and support sizes.
    ''' </summary>
    <InputDouble(3, "DimENR_CBW", "Bolt to Center Horizontal Distance", 0.0333375)> _
    Public DimENR_CBW As InputDouble
    ''' <summary>
    ''' H sets the body height and, through HB - H, the hub length. The hub is built only when HB is
    ''' greater than H.
    ''' </summary>
    <InputDouble(4, "DimENR_H", "Enclosure Height", 0.12938125)> _
    Public DimENR_H As InputDouble
    ''' <summary>
    ''' CBV sets the Z positions of the first two bolts. Divided by 3.6, it gives the Z offset of
    ''' both cap frames, -0.0207257 with the default.
    ''' </summary>
    <InputDouble(5, "DimENR_CBV", "Bolt to Center Vertical Distance", 0.0746125)> _
    Public DimENR_CBV As InputDouble
    ''' <summary>
    ''' With the default HB 0.149225 and H 0.12938125, (HB - H)*1.04 = 0.0206375. That value is both
    ''' the hub length and the height of both BoltPlacement boxes.
    ''' </summary>
    <InputDouble(6, "DimENR_HB", "Bolt Vertical Distance", 0.149225)> _
    Public DimENR_HB As InputDouble
    ''' <summary>
    ''' Sets the hub cylinder radius HU/2. The cable port is offset by -HU/2 in Y, matching the hub
    ''' translation.
    ''' </summary>
    <InputDouble(7, "DimENR_HU", "Hub Size", 0.0127)> _
    Public DimENR_HU As InputDouble
    ''' <summary>
    ''' L is cut into fractions for depths and thicknesses: L/20 = 0.01016 for the first two bolts,
    ''' L/24 ≈ 0.00847 for the plates, L/2.5 = 0.08128 for the body depth, and L/64 for the cap
    ''' covers.
    ''' </summary>
    <InputDouble(8, "DimENR_L", "Enclosure Length", 0.2032)> _
    Public DimENR_L As InputDouble
    ''' <summary>
    ''' TH only shifts the two BoltPlacement boxes, by half its value and in opposite directions.
    ''' </summary>
    <InputDouble(9, "DimENR_TH", "Total Height", 0.17065625)> _
    Public DimENR_TH As InputDouble
    ''' <summary>
    ''' A is the extruded length of Body along X. Through A/1.86 ≈ 0.10327 it is also the shift that
    ''' matrix5 gives the second copy of the body parts.
    ''' </summary>
    <InputDouble(10, "DimENR_A", "A", 0.1920875)> _
    Public DimENR_A As InputDouble
#End Region
#Region "Outputs"
    ''' <summary>
    ''' Assembly outputs are created and refreshed by EvaluateAssembly rather than by
    ''' ConstructOutputs. The datum point's custom shape properties are optional.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Optional)> _
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' The cable port's orientation properties are read-only, so its direction comes only from
    ''' EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort1 As AssemblyOutput
#End Region
#Region "Aspects"
    ' Simple Physical
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition
#End Region
    ''' <summary>
    ''' Builds a placement matrix from a translation and Euler angles in radians. The angles become
    ''' a unit quaternion, the quaternion becomes the rotation part, and the translation goes into
    ''' entries 12 to 14. The result is returned as Object, so callers either assign it to Matrix4X4
    ''' variables or convert it with CType.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        'Angles to quaternions:
        Dim sinHalfY As Double = Math.Sin(eulerAngles.Y / 2.0)
        ' Half angles are needed because a quaternion encodes a rotation by angle t through
        ' sin(t/2) and cos(t/2). X, Y and Z each name a rotation about that axis.
        Dim cosHalfY As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim sinHalfZ As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim cosHalfZ As Double = Math.Cos(eulerAngles.Z / 2.0)
        Dim sinHalfX As Double = Math.Sin(eulerAngles.X / 2.0)
        Dim cosHalfX As Double = Math.Cos(eulerAngles.X / 2.0)

        ' These products are computed once and reused in both qx and qw.
        Dim cosYCosZ As Double = cosHalfY * cosHalfZ
        Dim sinYSinZ As Double = sinHalfY * sinHalfZ
        ' For angles (0, 0, pi/2): sinHalfX = sinHalfY = 0 and cosHalfX = cosHalfY = 1, so qx = qy
        ' = 0 and qz = qw = sqrt(2)/2 ≈ 0.7071.
        Dim qx As Double = sinHalfX * cosYCosZ - cosHalfX * sinYSinZ
        Dim qy As Double = cosHalfX * sinHalfY * cosHalfZ + sinHalfX * cosHalfY * sinHalfZ
        Dim qz As Double = cosHalfX * cosHalfY * sinHalfZ - sinHalfX * sinHalfY * cosHalfZ
        Dim qw As Double = cosHalfX * cosYCosZ + sinHalfX * sinYSinZ

        'Quaternions to matrix:
        Dim matrix As New Matrix4X4
        ' Entries 0-2, 4-6 and 8-10 hold the rotated X, Y and Z axes, and 3, 7 and 11 stay zero.
        ' In the example above, entry 0 = 0.5 - 0.5 = 0 and entry 1 = 2*0.7071*0.7071 = 1, so the
        ' X axis turns onto +Y.
        matrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        matrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        matrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        matrix.SetIndexValue(3, 0)

        ' In the same example, entry 4 = -1 and entry 5 = 0, so Y turns onto -X: a quarter turn
        ' about Z.
        matrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        matrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        matrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        matrix.SetIndexValue(7, 0)

        ' With angles (0, pi/2, 0), qy = qw ≈ 0.7071 and qx = qz = 0. That makes entry 2 = -1 and
        ' entry 8 = 1, so X turns onto -Z. The hub and the cable port use this case.
        matrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        matrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        matrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        matrix.SetIndexValue(11, 0)

        ' The translation sits in entries 12 to 14 with entry 15 set to 1, so points are moved
        ' after the rotation is applied to them.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        Return matrix

    End Function

    ''' <summary>
    ''' Builds the physical aspect block by block. Each block makes one solid at the origin of its
    ''' own frame, moves it with a matrix, and stores it under a distinct output name. A block is
    ''' skipped when its guard size is zero or negative; each guard divides a dimension by a
    ''' positive constant, so it is really a sign test on that dimension.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        Try
            ' One helper creates every cylinder, while the prisms are built directly as
            ' Projection3d from a closed line string.
            Dim symbolGeometryHelper1 As New SymbolGeometryHelper
            'This coordinate system is for part place coordinate system.
            Dim collectionOfPlacementPoints As System.Collections.ObjectModel.Collection(Of Position)

            Dim geometry1 As Geometry3d
            Dim translation1 As Vector
            Dim rotation1 As Vector
            ' matrix1 is rebuilt in every block. matrix2 holds the offset shared by the body
            ' group, matrix4 and matrix6 the tilted cap frame, and matrix5 the X shift for the
            ' second copy. Each shared matrix must be computed before the blocks that multiply it
            ' in.
            Dim matrix1 As New Matrix4X4
            Dim matrix2 As New Matrix4X4

            Dim matrix4 As New Matrix4X4
            Dim matrix5 As New Matrix4X4
            Dim matrix6 As New Matrix4X4

            ' Insert your code for output Bolt(Cylinder1)
            If (DimENR_L.Value / 20 > 0) Then
                ' The first bolt stands at x = -CBW and z = HB - CBV (0.0746125 by default),
                ' offset in Y by its own length L/20. The quarter turn about Z swings the helper's
                ' local X axis onto +Y.
                translation1 = New Vector(-DimENR_CBW.Value, -DimENR_L.Value / 20, -DimENR_CBV.Value + DimENR_HB.Value)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                ' Giving the helper a freshly constructed matrix before each cylinder keeps any
                ' earlier placement out. The explicit Transform that follows does all of the
                ' positioning.
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                ' The radius is half the bolt diameter and the length is L/20, so a longer
                ' enclosure gives longer bolts.
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value / 2, DimENR_L.Value / 20)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt") = geometry1
            End If
            ' Insert your code for output Bolt(Cylinder2)
            If (DimENR_L.Value / 20 > 0) Then
                ' The second bolt mirrors the first in X (x = +CBW) and sits lower, at z = -CBV.
                ' It has the same L/20 guard, so both bolts appear or vanish together.
                translation1 = New Vector(DimENR_CBW.Value, -DimENR_L.Value / 20, -DimENR_CBV.Value)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value / 2, DimENR_L.Value / 20)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt2") = geometry1
            End If
            ' Insert your code for output BoltPlacement(Projection)
            If (DimENR_CBW.Value * 2.6666 / 2 > 0) Then
                ' The profile is a closed rectangle in the YZ plane, L/24 wide and (HB - H)*1.04
                ' tall. Its frame is lowered by TH/2 and raised by half the hub length: with
                ' defaults z = 0.01031875 - 0.085328125 ≈ -0.0750.
                translation1 = New Vector(0, -(DimENR_L.Value / 24) / 2, ((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2 - DimENR_TH.Value / 2)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                ' Five points close the rectangle by repeating the first corner. The line string
                ' is then extruded along +X.
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -(DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 24 / 2, -(DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 24 / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -(DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                ' The extrusion length is half of CBW*2.6666, about 0.0444 by default, which is
                ' the same quantity the guard tests.
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 2, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("BoltPlacement") = geometry1
            End If
            ' Insert your code for output BoltPlacement(Projection1)
            If (DimENR_CBW.Value * 2.6666 / 4 > 0) Then
                ' BoltPlacement2 reuses the same rectangle but starts at x ≈ -0.0444 and is raised
                ' by TH/2 instead of lowered, to z ≈ +0.0750. It has half the extrusion length,
                ' about 0.0222, and its guard uses the same /4 factor.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2, -(DimENR_L.Value / 24) / 2, -(DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2 + DimENR_TH.Value / 2)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -(DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 24 / 2, -(DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 24 / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -(DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 4, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("BoltPlacement2") = geometry1
            End If
            ' Insert your code for output Hub(Cylinder5)
            If ((DimENR_HB.Value - DimENR_H.Value) * 1.04 > 0) Then
                ' The hub is a cylinder of radius HU/2 and length (HB - H)*1.04, placed at the
                ' bottom face z = -H/2. The quarter turn about Y sends local X onto -Z, so the
                ' cylinder runs downward from that face if its axis follows local X.
                translation1 = New Vector(0, -DimENR_HU.Value / 2, -DimENR_H.Value / 2)
                rotation1 = New Vector(0, Math.PI / 2, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                ' The hub length is the guarded quantity, so HB equal to or below H leaves the hub
                ' out.
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_HU.Value / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Hub") = geometry1
            End If
            ' matrix2 moves the whole body group in -X by half of CBW*2.6666 plus one fourteenth
            ' of the amount A exceeds it by. With defaults: -0.04445 - (0.19209 - 0.08890)/14 ≈
            ' -0.0518.
            translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - (DimENR_A.Value - DimENR_CBW.Value * 2.6666) / 14, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix2 = GetTransformationMatrix(translation1, rotation1)
            ' Insert your code for output Body(Projection2)
            If (DimENR_A.Value > 0) Then
                ' Body is a box L/2.5 (0.08128) deep in Y and H tall, extruded along X for the
                ' full length A and set back in X by half of CBW*2.6666.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2, -(DimENR_L.Value / 2.5) / 2, 0)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                ' Every part of the body group is multiplied by matrix2 in this same operand
                ' order, so changing matrix2 moves them all together. Matrix products do not
                ' commute, so swapping the operands would change any placement that involves
                ' rotation.
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 2.5 / 2, -DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 2.5 / 2, DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2, False))
                ' The guard tests A itself, so a zero A removes only this box; the other
                ' body-group parts keep their own guards.
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_A.Value, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Body") = geometry1
            End If
            ' Insert your code for output Body(Projection3)
            If (DimENR_CBW.Value * 2.6666 > 0) Then
                ' Body2 is a thin plate L/24 thick, set just beyond the body box in Y at -L/48 -
                ' L/2.5. It has the same height H and an X width of CBW*2.6666.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2, -(DimENR_L.Value / 24) / 2 - DimENR_L.Value / 2.5, 0)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 24 / 2, -DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 24 / 2, DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -DimENR_H.Value / 2, False))
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Body2") = geometry1
            End If
            ' Insert your code for output Bolt(Cylinder3)
            If (DimENR_BD.Value / 1.5 > 0) Then
                ' Bolt3 to Bolt6 share radius BD*0.6 and length BD/1.5. They sit at the corners x
                ' = ±CBW*2.6666/2.4 (±0.0370) and z = ±H/2.3 (±0.0563), all at y = -L/2.5 - L/24 -
                ' BD/1.5 ≈ -0.0956. This block takes the +X, +Z corner.
                translation1 = New Vector(DimENR_CBW.Value * 2.6666 / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, DimENR_H.Value / 2.3)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                ' The corner bolts are wider than the first two bolts: radius BD*1.2/2 instead of
                ' BD/2.
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_BD.Value / 1.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt3") = geometry1
            End If
            ' Insert your code for output Bolt(Cylinder4)
            If (DimENR_BD.Value / 1.5 > 0) Then
                ' The same bolt with z negated gives the +X, -Z corner.
                translation1 = New Vector(DimENR_CBW.Value * 2.6666 / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, -DimENR_H.Value / 2.3)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_BD.Value / 1.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt4") = geometry1
            End If
            ' Insert your code for output Bolt(Cylinder9)
            If (DimENR_BD.Value / 1.5 > 0) Then
                ' The -X, -Z corner of the four-bolt pattern.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, -DimENR_H.Value / 2.3)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_BD.Value / 1.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt5") = geometry1
            End If
            ' Insert your code for output Bolt(Cylinder10)
            If (DimENR_BD.Value / 1.5 > 0) Then
                ' The -X, +Z corner, which completes the four.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, DimENR_H.Value / 2.3)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_BD.Value / 1.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt6") = geometry1
            End If
            ' Insert your code for output Support(Projection4)
            If (DimENR_CBW.Value * 2.6666 / 1.5 > 0) Then
                ' Support is a box L/6.5 deep and H/1.5 tall, extruded CBW*2.6666/1.5 (about
                ' 0.0593) along X. The translation of minus half that length centres it on x = 0,
                ' and it is raised by H/16. Its Y offset puts its centre half its own depth beyond
                ' Body2's outer face.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666 / 1.5) / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_L.Value / 6.5 / 2, DimENR_H.Value / 2 / 8)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 6.5) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 6.5 / 2, -(DimENR_H.Value / 1.5) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 6.5 / 2, (DimENR_H.Value / 1.5) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 6.5) / 2, (DimENR_H.Value / 1.5) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 6.5) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                ' The guard and the extrusion length are the same quantity, so the block runs
                ' exactly when the support would have positive length.
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 1.5, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Support") = geometry1
            End If
            ' matrix4 is the cap frame: a 35-degree turn about X (0.6109 rad) with its origin at y
            ' = CBW/1.135 - L ≈ -0.1738 and z = -CBV/3.6 ≈ -0.0207. Cap, CapCover, Hinge and
            ' Support2 are each wrapped by it and then by matrix2.
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix4 = GetTransformationMatrix(translation1, rotation1)
            ' Insert your code for output Cap(Projection5)
            If (DimENR_CBW.Value * 2.6666 / 3 > 0) Then
                translation1 = New Vector(0, 0, 0)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                ' The cap's own quarter turn about Z is wrapped first by the tilted cap frame and
                ' then by the body offset, as the two multiplications below build it up.
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix4 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                ' The profile is a regular octagon with vertices at 22.5 degrees plus multiples of
                ' 45 degrees, on a circle of radius R = s/(2*sin 22.5°) where s = CBW*2.6666/2.5.
                ' That radius makes every side exactly s. Defaults give s ≈ 0.03556 and R ≈
                ' 0.0465, and the ninth point repeats the first to close the outline.
                collectionOfPlacementPoints.Add(New Position(0, -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                ' The cap is extruded along X by CBW*2.6666/3, about 0.0296 by default, which is
                ' also its guard.
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 3, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Cap") = geometry1
            End If
            ' Insert your code for output CapCover(Projection6)
            If (DimENR_CBW.Value * 2.6666 / 4 > 0) Then
                ' CapCover is a thin plate L/64 thick and H/1.4 tall, extruded CBW*2.6666/4 along
                ' X and centred on x = 0. Its z shift (H/1.27 - H/1.2)/2 is slightly negative,
                ' about -0.0030 with defaults.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666 / 4) / 2, -(DimENR_L.Value / 64) / 2, (DimENR_H.Value / 1.27 - DimENR_H.Value / 1.2) / 2)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix4 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 64) / 2, -(DimENR_H.Value / 1.4) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 64 / 2, -(DimENR_H.Value / 1.4) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 64 / 2, (DimENR_H.Value / 1.4) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 64) / 2, (DimENR_H.Value / 1.4) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 64) / 2, -(DimENR_H.Value / 1.4) / 2, False))
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 4, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("CapCover") = geometry1
            End If
            ' Insert your code for output Hinge(Cylinder)
            If (DimENR_CBW.Value * 2.6666 / 3.5 > 0) Then
                ' The hinge is a cylinder of radius CBW/8 and length CBW*2.6666/3.5 (about
                ' 0.0254), centred on x = 0. Inside the cap frame it is raised by H/3.25 + CBW/8,
                ' about 0.0440 with defaults.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666 / 3.5) / 2, 0, (DimENR_H.Value / 1.3) / 2.5 + (DimENR_CBW.Value / 4) / 2)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix4 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, (DimENR_CBW.Value / 4) / 2, DimENR_CBW.Value * 2.6666 / 3.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Hinge") = geometry1
            End If
            ' Insert your code for output Support(Projection7)
            If (DimENR_CBW.Value * 2.6666 / 3 > 0) Then
                ' Support2 is a box L/5 deep and CBW*2.6666/1.8 tall, extruded CBW*2.6666/3. Its Y
                ' offset of L/10 + CBW*2.6666/3, about 0.0500 with defaults, places it away from
                ' the cap frame's origin.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666 / 3) / 2, ((DimENR_L.Value / 5) / 2) + DimENR_CBW.Value * 2.6666 / 3, -(DimENR_H.Value / 2.5) / 3)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix4 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 5) / 2, -(DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 5 / 2, -(DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 5 / 2, (DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 5) / 2, (DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 5) / 2, -(DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 3, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Support2") = geometry1
            End If
            ' matrix5 shifts by A/1.86 along X, about 0.1033 with defaults. The blocks from Body3
            ' to Support3 repeat earlier parts wrapped by matrix5 before matrix2, which produces a
            ' second copy beside the first.
            translation1 = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix5 = GetTransformationMatrix(translation1, rotation1)
            ' Insert your code for output Body3
            If (DimENR_CBW.Value * 2.6666 > 0) Then
                ' Body3 uses the same profile and offset as Body2, so only matrix5 separates the
                ' two plates.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2, -(DimENR_L.Value / 24) / 2 - DimENR_L.Value / 2.5, 0)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 24 / 2, -DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 24 / 2, DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, DimENR_H.Value / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -DimENR_H.Value / 2, False))
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Body3") = geometry1
            End If
            ' Insert your code for output Bolt10
            If (DimENR_BD.Value / 1.5 > 0) Then
                ' Bolt10, Bolt7, Bolt8 and Bolt9 repeat the corner bolts of the first copy with
                ' the same sizes and corners, moved by matrix5.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, DimENR_H.Value / 2.3)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_BD.Value / 1.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt10") = geometry1
            End If
            ' Insert your code for output Bolt7
            If (DimENR_BD.Value / 1.5 > 0) Then
                translation1 = New Vector(DimENR_CBW.Value * 2.6666 / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, DimENR_H.Value / 2.3)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_BD.Value / 1.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt7") = geometry1
            End If
            ' Insert your code for output Bolt8
            If (DimENR_BD.Value / 1.5 > 0) Then
                translation1 = New Vector(DimENR_CBW.Value * 2.6666 / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, -DimENR_H.Value / 2.3)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_BD.Value / 1.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt8") = geometry1
            End If
            ' Insert your code for output Bolt9
            If (DimENR_BD.Value / 1.5 > 0) Then
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, -DimENR_H.Value / 2.3)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_BD.Value / 1.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Bolt9") = geometry1
            End If
            ' Insert your code for output Support4
            If (DimENR_CBW.Value * 2.6666 / 1.5 > 0) Then
                ' Same box and offsets as Support, shifted along X by matrix5.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666 / 1.5) / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_L.Value / 6.5 / 2, DimENR_H.Value / 2 / 8)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 6.5) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 6.5 / 2, -(DimENR_H.Value / 1.5) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 6.5 / 2, (DimENR_H.Value / 1.5) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 6.5) / 2, (DimENR_H.Value / 1.5) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 6.5) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 1.5, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Support4") = geometry1
            End If
            ' matrix6 is built from the same translation and 35-degree turn as matrix4, so the
            ' second cap set gets the same tilt as the first.
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix6 = GetTransformationMatrix(translation1, rotation1)
            ' Insert your code for output Cap2
            If (DimENR_CBW.Value * 2.6666 / 3 > 0) Then
                translation1 = New Vector(0, 0, 0)
                rotation1 = New Vector(0, 0, Math.PI / 2)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                ' For the second cap the chain is matrix6, then matrix5, then matrix2. This
                ' matches the first cap's chain with the extra X shift added.
                matrix1 = matrix6 * matrix1
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                collectionOfPlacementPoints.Add(New Position(0, -Math.Cos(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI))), -Math.Sin(22.5 / 180 * Math.PI) * (DimENR_CBW.Value * 2.6666 / 2.5 / (2 * Math.Sin(22.5 / 180 * Math.PI)))))
                ' Same octagon and extrusion length as Cap, so the two caps are identical apart
                ' from placement.
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 3, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Cap2") = geometry1
            End If
            ' Insert your code for output CapCover2
            If (DimENR_CBW.Value * 2.6666 / 4 > 0) Then
                ' CapCover2, Hinge2 and Support3 repeat CapCover, Hinge and Support2 through the
                ' three-matrix chain matrix6, matrix5, matrix2.
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666 / 4) / 2, -(DimENR_L.Value / 64) / 2, (DimENR_H.Value / 1.27 - DimENR_H.Value / 1.2) / 2)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix6 * matrix1
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 64) / 2, -(DimENR_H.Value / 1.4) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 64 / 2, -(DimENR_H.Value / 1.4) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 64 / 2, (DimENR_H.Value / 1.4) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 64) / 2, (DimENR_H.Value / 1.4) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 64) / 2, -(DimENR_H.Value / 1.4) / 2, False))
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 4, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("CapCover2") = geometry1
            End If
            ' Insert your code for output Hinge2
            If (DimENR_CBW.Value * 2.6666 / 3.5 > 0) Then
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666 / 3.5) / 2, 0, (DimENR_H.Value / 1.3) / 2.5 + (DimENR_CBW.Value / 4) / 2)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix6 * matrix1
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                geometry1 = symbolGeometryHelper1.CreateCylinder(OccurrenceConnection, (DimENR_CBW.Value / 4) / 2, DimENR_CBW.Value * 2.6666 / 3.5)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Hinge2") = geometry1
            End If
            ' Insert your code for output Support3
            If (DimENR_CBW.Value * 2.6666 / 3 > 0) Then
                translation1 = New Vector(-(DimENR_CBW.Value * 2.6666 / 3) / 2, ((DimENR_L.Value / 5) / 2) + DimENR_CBW.Value * 2.6666 / 3, -(DimENR_H.Value / 2.5) / 3)
                rotation1 = New Vector(0, 0, 0)
                matrix1 = GetTransformationMatrix(translation1, rotation1)
                matrix1 = matrix6 * matrix1
                matrix1 = matrix5 * matrix1
                matrix1 = matrix2 * matrix1
                symbolGeometryHelper1.SetActiveMatrix(New Matrix4X4())
                collectionOfPlacementPoints = New System.Collections.ObjectModel.Collection(Of Position)
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 5) / 2, -(DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 5 / 2, -(DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, DimENR_L.Value / 5 / 2, (DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 5) / 2, (DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                collectionOfPlacementPoints.Add(New Position(0, -(DimENR_L.Value / 5) / 2, -(DimENR_CBW.Value * 2.6666 / 1.8) / 2, False))
                geometry1 = New Projection3d(New LineString3d(collectionOfPlacementPoints), New Vector(1.0, 0.0, 0.0), DimENR_CBW.Value * 2.6666 / 3, True)
                geometry1.Transform(matrix1)
                SimplePhysical.Outputs("Support3") = geometry1
            End If
            translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - (DimENR_A.Value - DimENR_CBW.Value * 2.6666) / 14, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix2 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix4 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix5 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix6 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - (DimENR_A.Value - DimENR_CBW.Value * 2.6666) / 14, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix2 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix4 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix5 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix6 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - (DimENR_A.Value - DimENR_CBW.Value * 2.6666) / 14, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix2 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix4 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix5 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix6 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - (DimENR_A.Value - DimENR_CBW.Value * 2.6666) / 14, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix2 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix4 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix5 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix6 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - (DimENR_A.Value - DimENR_CBW.Value * 2.6666) / 14, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix2 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix4 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation1 = New Vector(0, 0, 0)
            matrix5 = GetTransformationMatrix(translation1, rotation1)
            translation1 = New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            rotation1 = New Vector(35 / 180 * Math.PI, 0, 0)
            matrix6 = GetTransformationMatrix(translation1, rotation1)

        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace, so
            ' failures reach the caller unchanged.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates or refreshes the assembly outputs. For both the datum point and the cable port it
    ''' skips an output the user deleted, creates a missing one, and re-evaluates an existing one
    ''' only when the user has not taken over its behavior. Last, it passes the occurrence to
    ''' EvaluateWeightCG.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must come first, because both cable port helpers read _equipment.
            _equipment = DirectCast(Occurrence, Equipment)
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    ' A new output is placed during creation, so no separate evaluate call is
                    ' needed on this branch.
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not (Me.IsBehaviorControlledByUser(DatumPoint1.Output)) Then
                        ' Outputs under user control keep whatever placement the user gave them.
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' An output can be deleted on its own exactly when its behavior is
                ' user-controlled, and this flag is recomputed on every evaluation.
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not (Me.IsBehaviorControlledByUser(CablePort1.Output)) Then
                        ' Recomputing the placement here lets the port follow changed dimensions
                        ' and equipment moves.
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' Weight and centre of gravity are handled after both outputs are settled, with the
            ' occurrence itself as the business object.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ' INSERT your code for output 3(Cable Port 1)
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        ' The new port is built for this equipment from its part number and then placed by
        ' EvaluateCablePort1, so creation and later re-evaluation share one placement routine.
        Dim newCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        newCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        EvaluateCablePort1(newCablePort)
        Return newCablePort
    End Function

    ''' <summary>
    ''' Puts the cable port at the far end of the hub, facing along the hub's direction.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim oCablePort1 As CablePort = DirectCast(businessObject, CablePort)
        'Transform the relative location to the position in the catalog coordinate system
        oCablePort1.PortConstraint.PortPlacementType = PortPlacementType.CSTypeRefCornerAtCSCorner
        ' The offset is the hub's translation moved a further hub length down. Defaults give (0,
        ' -0.00635, -0.06469 - 0.02064) = (0, -0.00635, -0.08533).
        Dim initialOffset As Vector = New Vector(0, -DimENR_HU.Value / 2, -DimENR_H.Value / 2 - (DimENR_HB.Value - DimENR_H.Value) * 1.04)
        ' The quarter turn about Y sends local X onto -Z, the same rotation the hub uses.
        Dim initialOrientation As Vector = New Vector(0, Math.PI / 2, 0)
        ' Multiplying by the equipment matrix carries the local frame into the equipment's current
        ' placement, so the port follows the equipment when it moves or turns.
        Dim portTransform As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(initialOffset, initialOrientation), Matrix4X4)
        oCablePort1.Location = portTransform.Origin
        ' The port normal is the transformed X axis, which is -Z of the equipment frame before the
        ' equipment's own rotation is applied.
        oCablePort1.NormalVector = portTransform.XAxis
    End Sub

    ' INSERT your code for output 4(Datum Point 1)
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        'Datum Point1
        Dim dummyPosition As Position = New Position(0.0, 0.0, 0.0)

        ' The shape is created at a placeholder origin and then positioned by EvaluateDatumPoint1,
        ' the same routine used on re-evaluation.
        Dim oDatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Structural, AxisDirection.XAxis, dummyPosition, False)

        EvaluateDatumPoint1(oDatumPoint1)
        Return oDatumPoint1
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumShape As GenericShape = DirectCast(businessObject, GenericShape)
        ' The datum point is held at the parent's origin, with zero offset on each axis.
        Dim datumPoint1Position As Position = New Position(0.0, 0.0, 0.0)
        SetChildPositonRelativeToParent(datumShape, datumPoint1Position)
    End Sub
    ''' <summary>
    ''' Wraps Math.Atan and returns an angle in radians between -pi/2 and pi/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#Region "Interface ICustomWeightCG Members"
    ' INSERT your code for output 1001(Add Weight and CG to MJXAEEQPWeightCG)
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

    ''' <summary>
    ''' Holds a copy of a pipe port definition's values in plain fields, filled once by the
    ''' constructor.
    ''' </summary>
    Private Class PipingPort
        Public EndPractice As Long
        Public EndPreparation As Long
        Public EndStandard As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double ' Applies only to Flange or Mechanical Groove
        Public FlangeProjection As Double
        Public FlangeProjectionOrSocketOffset As Double ' Applies only to Flange, Mechanical Groove, or Socket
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
        Public RaisedFaceOrSocketDiameter As Double ' Applies only to Flange or Socket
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
        ''' Copies each property across. FlangeProjectionOrSocketOffset and
        ''' SeatingOrGrooveOrSocketDepth are kept as given and are also split into FlangeProjection
        ''' and SeatingDepth according to the termination class.
        ''' </summary>
        Public Sub New(portDefinition As PipePortDef)
            EndPractice = portDefinition.EndPractice
            EndPreparation = portDefinition.EndPreparation
            EndStandard = portDefinition.EndStandard
            FlangeOrHubOutsideDiameter = portDefinition.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = portDefinition.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = portDefinition.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = portDefinition.FlangeProjectionOrSocketOffset
            ' Only termination class 5 gives FlangeProjection and SeatingDepth the definition's
            ' values; every other class sets both to zero.
            If portDefinition.TerminationClass = 5 Then
                FlangeProjection = portDefinition.FlangeProjectionOrSocketOffset
                SeatingDepth = portDefinition.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            ' CInt converts the flow direction to an Integer, which is then widened into the Long
            ' field.
            FlowDirection = CInt(portDefinition.FlowDirection)
            ID = portDefinition.Id
            LinerThicknessAtFaceOfFlange = portDefinition.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = portDefinition.LinerThicknessAtInsideDiameter
            ' NPD is stored as two fields: its numeric size and its units string.
            NPD = portDefinition.NPD.Size
            NPDUnitType = portDefinition.NPD.Units
            PipingInsideDiameter = portDefinition.PipingInsideDiameter
            PipingOutsideDiameter = portDefinition.PipingOutsideDiameter
            PipingPointBasis = portDefinition.PipingPointBasis
            PortIndex = portDefinition.PortIndex
            PressureRating = portDefinition.PressureRating
            RaisedFaceOrSocketDiameter = portDefinition.RaisedFaceOrSocketDiameter
            RatingPractice = portDefinition.RatingPractice
            ReinforcedWallThickness = portDefinition.ReinforcedWallThickness
            SchedulePractice = portDefinition.SchedulePractice
            ScheduleThickness = portDefinition.ScheduleThickness
            SeatingOrGrooveOrSocketDepth = portDefinition.SeatingOrGrooveOrSocketDepth
            TerminationClass = portDefinition.TerminationClass
            TerminationSubClass = portDefinition.TerminationSubClass
            WallThicknessOrGrooveSetback = portDefinition.WallThicknessOrGrooveSetback
        End Sub

    End Class

End Class
