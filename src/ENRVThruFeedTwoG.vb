' Builds a parametric equipment symbol from nine length inputs. ConstructOutputs creates solids in
' the Physical aspect, and EvaluateAssembly maintains a datum point and two cable ports on the
' equipment occurrence. Every solid and both ports are placed with GetTransformationMatrix, which
' turns a translation plus three rotation angles into a 4x4 transform. Many solids also chain the
' shared frames matrix1 to matrix4, so each group of parts moves together. EvaluateAssembly must
' store the occurrence in _equipment before any port is created or re-evaluated, because the port
' code reads its part number and world matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Inputs are read by index from the catalog, ConstructOutputs creates the physical solids, and
''' EvaluateAssembly keeps the datum and port outputs. Each solid is emitted only when its size test
''' passes, so the set of named Physical outputs depends on the input values; the class is marked
''' non-cacheable with variable outputs.
''' </summary>
<CacheOption(CacheOptionType.NonCacheable), VariableOutputs, SymbolVersion("1.0.0.0")> _
Public Class ENRVThruFeedTwoG : Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    ''' <summary>
    ''' Equipment occurrence captured at the start of EvaluateAssembly. The CablePort create and
    ''' evaluate methods read its part number and Matrix, so it must be assigned before they run.
    ''' </summary>
    Dim _equipment As Equipment

    '  Set Input which are coming from GDB
    '***********************************************
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' The first two bolts use BD/2 as radius. Bolt3 to Bolt10 use radius BD*1.2/2 and length
    ''' BD/1.5, which the defaults make 0.00523875 and about 0.00582.
    ''' </summary>
    <InputDouble(2, "DimENR_BD", "Bolt Diameter", 0.00873125)> Public DimENR_BD As InputDouble
    ''' <summary>
    ''' CBW is used mostly as W = CBW*2.6666, about 0.0889 with the default. W is the sweep length
    ''' of Body2 and Body3 and scales the supports, caps, covers and hinges. CBW itself sets the
    ''' first two bolts' X offsets and the hinge radius CBW/8.
    ''' </summary>
    <InputDouble(3, "DimENR_CBW", "Bolt to Center Horizontal Distance", 0.0333375)> Public DimENR_CBW As InputDouble
    ''' <summary>
    ''' H is the body height, giving a profile half-height of H/2. The difference HB - H, scaled by
    ''' 1.04, drives the bolt placement blocks, the hub length and both port offsets. With defaults
    ''' HB - H = 0.01984375 and (HB - H)*1.04 = 0.0206375; HB below H makes these negative.
    ''' </summary>
    <InputDouble(4, "DimENR_H", "Enclosure Height", 0.12938125)> Public DimENR_H As InputDouble
    ''' <summary>
    ''' CBV shifts only the first two bolts vertically and sets the Z offset -CBV/3.6 of the cap
    ''' frames matrix2 and matrix4.
    ''' </summary>
    <InputDouble(5, "DimENR_CBV", "Bolt to Center Vertical Distance", 0.0746125)> Public DimENR_CBV As InputDouble
    <InputDouble(6, "DimENR_HB", "Bolt Vertical Distance", 0.149225)> Public DimENR_HB As InputDouble
    ''' <summary>
    ''' HU gives the hub radius HU/2 and the -HU/2 Y offset shared by the hub solid and both cable
    ''' ports.
    ''' </summary>
    <InputDouble(7, "DimENR_HU", "Hub Size", 0.0127)> Public DimENR_HU As InputDouble
    ''' <summary>
    ''' L scales most Y-direction sizes: L/20 for the first two bolts, L/2.5 for Body depth, L/24
    ''' for Body2, Body3 and the placement blocks, L/13 for the supports, L/128 for the cap covers
    ''' and L/5 for Support2 and Support3.
    ''' </summary>
    <InputDouble(8, "DimENR_L", "Enclosure Length", 0.2032)> Public DimENR_L As InputDouble
    ''' <summary>
    ''' TH is read only by the two BoltPlacement solids, which it moves down and up by TH/2
    ''' respectively.
    ''' </summary>
    <InputDouble(9, "DimENR_TH", "Total Height", 0.17065625)> Public DimENR_TH As InputDouble
    ''' <summary>
    ''' A is the Body sweep length and also sets the shared frames: matrix1 shifts X by -W/2 - (A -
    ''' W)/14 and matrix3 by A/1.86.
    ''' </summary>
    <InputDouble(10, "DimENR_A", "A", 0.1920875)> Public DimENR_A As InputDouble

    ' Assembly outputs
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.OnPropertyPage)> Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Port outputs are built in EvaluateAssembly rather than ConstructOutputs. Both show the
    ''' orientation interface on the property page as read-only.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.OnPropertyPageAndReadOnly)> Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.OnPropertyPageAndReadOnly)> Public CablePort2 As AssemblyOutput

    ' Aspects
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Builds a rigid transform from a translation and three angles in radians. Half-angle sines
    ''' and cosines form a unit quaternion, which is expanded into the rotation Rz(Z)*Ry(Y)*Rx(X).
    ''' Example: angles (0, 0, π/2) give elements 0-2 = (0, 1, 0) and 4-6 = (-1, 0, 0), so local X
    ''' maps to global Y and local Y to -X.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim ortn As Matrix4X4
        ' Half-angle sines and cosines: yaw and n belong to the Y angle, roll and r to Z, and y
        ' and p to X. Go by the Euler component each one reads, not by its name.
        Dim yaw As Double = Math.Sin(eulerAngles.Y / 2), _
            n As Double = Math.Cos(eulerAngles.Y / 2), _
            roll As Double = Math.Sin(eulerAngles.Z / 2), _
            r As Double = Math.Cos(eulerAngles.Z / 2), _
            y As Double = Math.Sin(eulerAngles.X / 2), _
            p As Double = Math.Cos(eulerAngles.X / 2)
        ' h and t are shared products. x, q, w and s are the quaternion's X, Y, Z and scalar
        ' parts; they form a unit quaternion for any finite angles.
        Dim h As Double = n * r, _
            t As Double = yaw * roll, _
            x As Double = (y * h) - (p * t), _
            q As Double = (p * yaw * r) + (y * n * roll), _
            w As Double = (p * n * roll) - (y * yaw * r), _
            s As Double = (p * h) + (y * t)
        ortn = New Matrix4X4
        ' Elements 0-2 receive the image of local X, 4-6 of local Y and 8-10 of local Z. For a
        ' unit quaternion, element 0 equals 1 - 2(q² + w²); the other diagonal terms follow the
        ' same pattern.
        ortn.SetIndexValue(0, (((s * s) + (x * x)) - (q * q)) - (w * w))
        ortn.SetIndexValue(1, (2 * x * q) + (2 * s * w))
        ortn.SetIndexValue(2, (2 * x * w) - (2 * s * q))
        ' Elements 3, 7 and 11 stay 0, so the matrix is affine and does no projection.
        ortn.SetIndexValue(3, 0)
        ortn.SetIndexValue(4, (2 * x * q) - (2 * s * w))
        ortn.SetIndexValue(5, (((s * s) - (x * x)) + (q * q)) - (w * w))
        ortn.SetIndexValue(6, (2 * q * w) + (2 * s * x))
        ortn.SetIndexValue(7, 0)
        ortn.SetIndexValue(8, (2 * x * w) + (2 * s * q))
        ortn.SetIndexValue(9, (2 * q * w) - (2 * s * x))
        ortn.SetIndexValue(10, ((s * s) - (x * x)) - (q * q) + (w * w))
        ortn.SetIndexValue(11, 0)
        ' Translation goes in elements 12-14 with 1 in element 15. Points are therefore rotated
        ' about the local origin and then moved to the given position.
        ortn.SetIndexValue(12, translation.X)
        ortn.SetIndexValue(13, translation.Y)
        ortn.SetIndexValue(14, translation.Z)
        ortn.SetIndexValue(15, 1)
        GetTransformationMatrix = ortn
    End Function

    ''' <summary>
    ''' Creates the Physical aspect solids. Each part is built at the origin with the helper's
    ''' active matrix reset to identity, then moved by cb.Transform. Parts of the enclosure group
    ''' apply their own placement first and then the shared frames. Each part is guarded by a test
    ''' that one of its size terms is positive; when that test fails, the named output is never set.
    ''' Any exception is rethrown unchanged.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim helper As New SymbolGeometryHelper
            Dim tmpVec As Vector
            Dim tmpVecRot As Vector
            ' matrix is the per-part scratch placement. matrix1 to matrix4 are shared frames and
            ' must be built before the parts that chain them: matrix1 before Body, matrix2 before
            ' Cap, matrix3 before Body3 and matrix4 before Cap2.
            Dim matrix As New Matrix4X4
            Dim matrix1 As New Matrix4X4
            Dim matrix2 As New Matrix4X4
            Dim matrix3 As New Matrix4X4
            Dim matrix4 As New Matrix4X4
            Dim cb As Geometry3d
            ' Profile points for the swept solids. Each profile lies in the local YZ plane (X = 0)
            ' and repeats its first point to close the loop before Projection3d sweeps it along
            ' +X.
            Dim collectionCB As Collection(Of Position)


            ' bolt
            If DimENR_L.Value / 20 > 0 Then
                ' First bolt: a cylinder of radius BD/2 and length L/20. With defaults the
                ' translation is (-0.0333375, -0.01016, 0.0746125), because -CBV + HB = -0.0746125
                ' + 0.149225. The 90° Z rotation turns local X into global Y.
                tmpVec = New Vector(-DimENR_CBW.Value, -(DimENR_L.Value / 20), (-DimENR_CBV.Value) + DimENR_HB.Value)
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                ' Reset before every creation, so the only placement comes from the explicit
                ' cb.Transform below.
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value / 2), DimENR_L.Value / 20)
                cb.Transform(matrix)
                ' Outputs are keyed by name, so each part needs its own name; a second assignment
                ' under the same name would replace the first solid.
                SimplePhysical.Outputs("Bolt") = cb
            End If

            ' bolt
            If DimENR_L.Value / 20 > 0 Then
                ' Second bolt. With defaults its position is the first bolt's with X and Z
                ' negated, (0.0333375, -0.01016, -0.0746125), because HB is twice CBV there.
                tmpVec = New Vector(DimENR_CBW.Value, -(DimENR_L.Value / 20), -DimENR_CBV.Value)
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value / 2), DimENR_L.Value / 20)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Bolt2") = cb
            End If

            ' bolt
            If ((DimENR_CBW.Value * 2.6666) / 2 > 0) Then
                ' Construct BoltPlacement
                tmpVec = New Vector(0, (-(DimENR_L.Value / (6 * 4)) / 2), ((((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2) - (DimENR_TH.Value / 2)))
                ' BoltPlacement block, with no rotation. With defaults the translation just built
                ' is (0, -0.00423, 0.01031875 - 0.085328125), about (0, -0.00423, -0.0750094),
                ' which puts the block below the origin by roughly half of TH.
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                ' Rectangle of half-width L/48 in Y and half-height (HB - H)*1.04/2 in Z, about
                ' ±0.00423 by ±0.01032 with defaults.
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (6 * 4)) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (6 * 4) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (6 * 4) / 2, ((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (6 * 4)) / 2, ((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (6 * 4)) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                ' Swept along +X for W/2, about 0.04445 with defaults. The guard above tests this
                ' same length.
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 2, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("BoltPlacement") = cb
            End If

            ' bolt
            If ((DimENR_CBW.Value * 2.6666) / 2 > 0) Then
                ' Construct BoltPlacement2
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2, (-(DimENR_L.Value / (6 * 4)) / 2), ((-((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2) + (DimENR_TH.Value / 2)))
                ' BoltPlacement2 reuses BoltPlacement's profile and length. It is shifted -W/2 in
                ' X and up by TH/2 - (HB - H)*1.04/2, about +0.0750 with defaults, so the pair
                ' sits symmetrically in Z.
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (6 * 4)) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (6 * 4) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (6 * 4) / 2, ((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (6 * 4)) / 2, ((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (6 * 4)) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2))
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 2, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("BoltPlacement2") = cb
            End If

            ' hub
            If (((DimENR_HB.Value - DimENR_H.Value) * 1.04 * 2) + DimENR_H.Value > 0) Then
                ' Construct Hub
                tmpVec = New Vector(0, -(DimENR_HU.Value / 2), ((((DimENR_HB.Value - DimENR_H.Value) * 1.04 * 2) + DimENR_H.Value) / 2))
                ' Hub: a rotation of π/2 about Y maps local X to global -Z. Its length (HB -
                ' H)*1.04*2 + H is 0.17065625 with defaults. The translation puts the hub's
                ' reference point at half that length, 0.0853281, with a Y offset of -HU/2.
                tmpVecRot = New Vector(0, 1.5707963267948966, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                ' Radius HU/2. The guard uses the same length expression, so a hub with a
                ' non-positive length is skipped.
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_HU.Value / 2), (DimENR_HB.Value - DimENR_H.Value) * 1.04 * 2 + DimENR_H.Value)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Hub") = cb
            End If

            ' matrix1 is the shared frame for the whole enclosure group, a pure X shift of -W/2 -
            ' (A - W)/14. With defaults this is -0.04445 - (0.1920875 - 0.0888978)/14, about
            ' -0.05182. It is built unconditionally because later parts use it even when Body is
            ' skipped.
            tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - ((DimENR_A.Value - (DimENR_CBW.Value * 2.6666)) / (7 * 2)), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix1 = GetTransformationMatrix(tmpVec, tmpVecRot)

            '  body
            If DimENR_A.Value > 0 Then
                ' Construct Body
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2, (-(DimENR_L.Value / 2.5) / 2), 0)
                ' Body: a box of depth L/2.5 (±0.04064 in Y) and height H (±0.0646906 in Z), swept
                ' A = 0.1920875 along X. Its local shift is (-W/2, -L/5, 0), and it is then placed
                ' in matrix1.
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                ' matrix1 is multiplied on the left, the same order the port code uses with the
                ' equipment matrix, so the local shift is applied inside matrix1's frame.
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 2.5 / 2, -DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 2.5 / 2, DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 2.5) / 2, DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2))
                ' Body is the only solid swept by A, and the guard on A > 0 tests that same
                ' length.
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), DimENR_A.Value, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Body") = cb
            End If

            ' Body2: a slab of depth L/24 and height H swept W along X. It sits just beyond Body
            ' in -Y: the Y shift is -L/48 - L/2.5, about -0.08551 with defaults, so the slab spans
            ' Y from -L/2.5 - L/24 to -L/2.5.
            If (DimENR_CBW.Value * 2.6666 > 0) Then
                ' Construct Body2
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2, ((-(DimENR_L.Value / (6 * 4)) / 2) - (DimENR_L.Value / 2.5)), 0)
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (6 * 4)) / 2, -DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (6 * 4) / 2, -DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (6 * 4) / 2, DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (6 * 4)) / 2, DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (6 * 4)) / 2, -DimENR_H.Value / 2))
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), DimENR_CBW.Value * 2.6666, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Body2") = cb
            End If

            ' bolt
            If (DimENR_BD.Value / 1.5 > 0) Then
                ' Bolt3 to Bolt6 are four studs at X = ±W/2.4 (±0.03704) and Z = ±H/2.3
                ' (±0.05625). Their Y is -(L/2.5 + L/24 + BD/1.5), about -0.09557, which is one
                ' stud length beyond Body2's far face. The sign pairs are Bolt3 (+X,+Z), Bolt4
                ' (+X,-Z), Bolt5 (-X,-Z) and Bolt6 (-X,+Z).
                tmpVec = New Vector((DimENR_CBW.Value * 2.6666) / 2.4, (-(DimENR_L.Value / 2.5) - (DimENR_L.Value / (6 * 4)) - DimENR_BD.Value / 1.5), DimENR_H.Value / 2.3)
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                ' Stud radius is BD*1.2/2 and length is BD/1.5. All eight studs share the guard
                ' BD/1.5 > 0, so they appear or vanish together.
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_BD.Value / 1.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Bolt3") = cb
            End If

            ' bolt
            If (DimENR_BD.Value / 1.5 > 0) Then
                tmpVec = New Vector((DimENR_CBW.Value * 2.6666) / 2.4, (-(DimENR_L.Value / 2.5) - (DimENR_L.Value / (6 * 4)) - DimENR_BD.Value / 1.5), (-(DimENR_H.Value / 2.3)))
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_BD.Value / 1.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Bolt4") = cb
            End If

            ' bolt
            If (DimENR_BD.Value / 1.5 > 0) Then
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2.4, (-(DimENR_L.Value / 2.5) - (DimENR_L.Value / (6 * 4)) - DimENR_BD.Value / 1.5), (-(DimENR_H.Value / 2.3)))
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_BD.Value / 1.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Bolt5") = cb
            End If

            ' bolt
            If (DimENR_BD.Value / 1.5 > 0) Then
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2.4, (-(DimENR_L.Value / 2.5) - (DimENR_L.Value / (6 * 4)) - DimENR_BD.Value / 1.5), (DimENR_H.Value / 2.3))
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_BD.Value / 1.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Bolt6") = cb
            End If

            ' Support: a block of depth L/6.5 and height H/1.5 swept W/1.5 along X. The -W/3 X
            ' shift centres it, and it sits beyond Body2 at Y = -(L/2.5 + L/24 + L/13), about
            ' -0.10538, with a Z shift of H/16, about 0.00809.
            If ((DimENR_CBW.Value * 2.6666) / 1.5 > 0) Then
                ' Construct Support
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666 / 1.5) / 2, (-(DimENR_L.Value / 2.5) - (DimENR_L.Value / (6 * 4)) - (DimENR_L.Value / 6.5 / 2)), (((DimENR_H.Value * (1 / 2)) / 4) / 2))
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 6.5) / 2, -((DimENR_H.Value / 1.5) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 6.5 / 2, -((DimENR_H.Value / 1.5) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 6.5 / 2, (DimENR_H.Value / 1.5) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 6.5) / 2, (DimENR_H.Value / 1.5) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 6.5) / 2, -((DimENR_H.Value / 1.5) / 2)))
                ' The sweep length W/1.5 matches the guard, so the block is skipped whenever CBW
                ' is not positive.
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 1.5, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Support") = cb
            End If

            ' cap
            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            ' Cap frame matrix2: a 35° rotation about X after a shift of (0, CBW/1.135 - L,
            ' -CBV/3.6), about (0, -0.17383, -0.02073) with defaults. Cap, CapCover, Hinge and
            ' Support2 are placed in this frame and then in matrix1.
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix2 = GetTransformationMatrix(tmpVec, tmpVecRot)
            If ((DimENR_CBW.Value * 2.6666) / 3 > 0) Then
                ' Construct Cap
                tmpVec = New Vector(0, 0, 0)
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                ' Cap's own placement is only a 90° Z turn. It is composed as matrix1 * matrix2 *
                ' local, keeping the same left-multiplication order as Body.
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix2 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                ' Octagon profile with R = (W/2.5)/2 / sin 22.5°. The vertices are (±R cos 22.5°,
                ' ±R sin 22.5°) and (±R sin 22.5°, ±R cos 22.5°), which form a regular octagon of
                ' side W/2.5 and flat-to-flat width 2R cos 22.5°. Defaults give vertices near
                ' (±0.04292, ±0.01778), and the ninth point repeats the first.
                collectionCB.Add(New Position(0, -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                collectionCB.Add(New Position(0, -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                collectionCB.Add(New Position(0, Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)), -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                collectionCB.Add(New Position(0, Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)), -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                collectionCB.Add(New Position(0, Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)), Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))))
                collectionCB.Add(New Position(0, Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)), Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))))
                collectionCB.Add(New Position(0, -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))))
                collectionCB.Add(New Position(0, -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))))
                collectionCB.Add(New Position(0, -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                ' Swept W/3, about 0.02963, along the cap's local X. The guard tests the same
                ' value.
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 3, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Cap") = cb
            End If

            If (DimENR_CBW.Value * 2.6666) / 4 > 0 Then
                ' Construct CapCover
                tmpVec = New Vector(-((DimENR_CBW.Value * 2.6666) / 4) / 2, (-(DimENR_L.Value / (16 * 4)) / 2), (((DimENR_H.Value / 1.27) - (DimENR_H.Value / (1 + 1 / 5))) / 2))
                ' CapCover: a plate L/128 thick (±0.0015875) and H/1.4 tall (±0.04621), swept W/4,
                ' about 0.02222. Its Z shift (H/1.27 - H/1.2)/2 is slightly negative, about
                ' -0.00297 with defaults.
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix2 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (16 * 4)) / 2, -((DimENR_H.Value / (1 + 2 / 5)) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (16 * 4) / 2, -((DimENR_H.Value / (1 + 2 / 5)) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (16 * 4) / 2, (DimENR_H.Value / (1 + 2 / 5)) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (16 * 4)) / 2, (DimENR_H.Value / (1 + 2 / 5)) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (16 * 4)) / 2, -((DimENR_H.Value / (1 + 2 / 5)) / 2)))
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 4, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("CapCover") = cb
            End If

            ' hinge
            If ((DimENR_CBW.Value * 2.6666) / 3.5 > 0) Then
                ' Hinge: a cylinder of radius CBW/8 (about 0.004167) and length W/3.5 (about
                ' 0.0254). It is shifted -W/7 in X and up by H/3.25 + CBW/8, about 0.04398, all
                ' within the cap frame.
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / (3.5 * 2), 0, ((DimENR_H.Value / 1.3 / 2.5) + (DimENR_CBW.Value / (4) / 2)))
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix2 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_CBW.Value / (4 * 2)), (DimENR_CBW.Value * 2.6666) / 3.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Hinge") = cb
            End If

            ' support
            If ((DimENR_CBW.Value * 2.6666) / 3 > 0) Then
                ' Construct Support2
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / (3 * 2), ((DimENR_L.Value / (5 * 2)) + ((DimENR_CBW.Value * 2.6666) / 3)), (-(DimENR_H.Value / 2.5) / 3))
                ' Support2: a block of depth L/5 (±0.02032) and height W/1.8 (±0.02469) swept W/3.
                ' It is shifted by (-W/6, L/10 + W/3, -H/7.5), about (-0.01482, 0.04995, -0.01725)
                ' with defaults, within the cap frame.
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix2 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 5) / 2, -(((DimENR_CBW.Value * 2.6666) / (1 + 4 / 5)) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 5 / 2, -(((DimENR_CBW.Value * 2.6666) / (1 + 4 / 5)) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 5 / 2, (DimENR_CBW.Value * 2.6666) / (1 + 4 / 5) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 5) / 2, (DimENR_CBW.Value * 2.6666) / (1 + 4 / 5) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 5) / 2, -(((DimENR_CBW.Value * 2.6666) / (1 + 4 / 5)) / 2)))
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 3, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Support2") = cb
            End If

            ' matrix3 is a pure X shift of A/1.86, about 0.10327. Body3 through Support3 repeat
            ' Body2, the four studs, Support, Cap, CapCover, Hinge and Support2 with matrix3
            ' inserted before matrix1, so the second group is a copy of the first moved along X.
            tmpVec = New Vector((DimENR_A.Value / 1.86), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix3 = GetTransformationMatrix(tmpVec, tmpVecRot)

            '  body
            If (DimENR_CBW.Value * 2.6666 > 0) Then
                ' Construct Body3
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2, (-(DimENR_L.Value / (6 * 4)) / 2 - DimENR_L.Value / 2.5), 0)
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                ' Because matrix3 is only a translation, Body3 sits exactly A/1.86 further along X
                ' than Body2 in matrix1's frame.
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -DimENR_L.Value / (6 * 4) / 2, -DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (6 * 4) / 2, -DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (6 * 4) / 2, DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, -DimENR_L.Value / (6 * 4) / 2, DimENR_H.Value / 2))
                collectionCB.Add(New Position(0.0, -DimENR_L.Value / (6 * 4) / 2, -DimENR_H.Value / 2))
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), DimENR_CBW.Value * 2.6666, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Body3") = cb
            End If

            ' bolt
            If (DimENR_BD.Value / 1.5 > 0) Then
                ' Bolt10 takes the (-X, +Z) corner that Bolt6 has in the first group. Bolt7, Bolt8
                ' and Bolt9 follow at (+X,+Z), (+X,-Z) and (-X,-Z).
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2.4, (-(DimENR_L.Value / 2.5 + DimENR_L.Value / (6 * 4) + DimENR_BD.Value / 1.5)), DimENR_H.Value / 2.3)
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_BD.Value / 1.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Bolt10") = cb
            End If

            ' bolt
            If (DimENR_BD.Value / 1.5 > 0) Then
                tmpVec = New Vector(DimENR_CBW.Value * 2.6666 / 2.4, (-(DimENR_L.Value / 2.5) - (DimENR_L.Value / (6 * 4)) - DimENR_BD.Value / 1.5), DimENR_H.Value / 2.3)
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_BD.Value / 1.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Bolt7") = cb
            End If

            ' bolt
            If (DimENR_BD.Value / 1.5 > 0) Then
                tmpVec = New Vector(DimENR_CBW.Value * 2.6666 / 2.4, (-(DimENR_L.Value / 2.5) - (DimENR_L.Value / (6 * 4)) - DimENR_BD.Value / 1.5), (-(DimENR_H.Value / 2.3)))
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_BD.Value / 1.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Bolt8") = cb
            End If

            ' bolt
            If (DimENR_BD.Value / 1.5 > 0) Then
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2.4, (-(DimENR_L.Value / 2.5) - (DimENR_L.Value / (6 * 4)) - DimENR_BD.Value / 1.5), (-(DimENR_H.Value / 2.3)))
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_BD.Value / 1.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Bolt9") = cb
            End If

            ' Support4 has the same size and offsets as Support, moved by matrix3.
            If ((DimENR_CBW.Value * 2.6666) / 1.5 > 0) Then
                ' Construct Support4
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666 / 1.5) / 2, (-(DimENR_L.Value / 2.5) - (DimENR_L.Value / (6 * 4)) - (DimENR_L.Value / 6.5 / 2)), ((DimENR_H.Value * (1 / 2)) / 4) / 2)
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 6.5) / 2, -((DimENR_H.Value / 1.5) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 6.5 / 2, -((DimENR_H.Value / 1.5) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 6.5 / 2, (DimENR_H.Value / 1.5) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 6.5) / 2, (DimENR_H.Value / 1.5) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 6.5) / 2, -((DimENR_H.Value / 1.5) / 2)))
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 1.5, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Support4") = cb
            End If

            ' cap
            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            ' matrix4 is built from the same translation and 35° X rotation as matrix2. Cap2,
            ' CapCover2, Hinge2 and Support3 therefore match their first-group counterparts apart
            ' from the matrix3 shift.
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix4 = GetTransformationMatrix(tmpVec, tmpVecRot)
            If ((DimENR_CBW.Value * 2.6666) / 3 > 0) Then
                ' Construct Cap2
                tmpVec = New Vector(0, 0, 0)
                tmpVecRot = New Vector(0, 0, 90 * Math.PI / 180)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                ' Four transforms are chained here: the local 90° Z turn, then matrix4, matrix3
                ' and matrix1, each applied from the left.
                matrix = matrix4 * matrix
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0, -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                collectionCB.Add(New Position(0, -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                collectionCB.Add(New Position(0, Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)), -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                collectionCB.Add(New Position(0, Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)), -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                collectionCB.Add(New Position(0, Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)), Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))))
                collectionCB.Add(New Position(0, Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)), Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))))
                collectionCB.Add(New Position(0, -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))))
                collectionCB.Add(New Position(0, -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))))
                collectionCB.Add(New Position(0, -(Math.Cos((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180))), -(Math.Sin((45 / 2) * Math.PI / 180) * ((((DimENR_CBW.Value * 2.6666) / 2.5) / 2) / Math.Sin((45 / 2) * Math.PI / 180)))))
                ' Same octagon and W/3 sweep as Cap.
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 3, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Cap2") = cb
            End If

            If (DimENR_CBW.Value * 2.6666) / 4 > 0 Then
                ' Construct CapCover2
                tmpVec = New Vector(-((DimENR_CBW.Value * 2.6666) / 4) / 2, (-(DimENR_L.Value / (16 * 4)) / 2), (((DimENR_H.Value / 1.27) - (DimENR_H.Value / (1 + 1 / 5))) / 2))
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                ' CapCover2 uses CapCover's plate and offsets inside matrix4 and matrix3.
                matrix = matrix4 * matrix
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (16 * 4)) / 2, -((DimENR_H.Value / (1 + 2 / 5)) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (16 * 4) / 2, -((DimENR_H.Value / (1 + 2 / 5)) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / (16 * 4) / 2, (DimENR_H.Value / (1 + 2 / 5)) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (16 * 4)) / 2, (DimENR_H.Value / (1 + 2 / 5)) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / (16 * 4)) / 2, -((DimENR_H.Value / (1 + 2 / 5)) / 2)))
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 4, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("CapCover2") = cb
            End If

            ' Hinge2
            If ((DimENR_CBW.Value * 2.6666) / 3.5 > 0) Then
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / (3.5 * 2), 0, ((DimENR_H.Value / 1.3 / 2.5) + (DimENR_CBW.Value / (4) / 2)))
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix4 * matrix
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                ' Same radius CBW/8 and length W/3.5 as Hinge.
                cb = helper.CreateCylinder(OccurrenceConnection, (DimENR_CBW.Value / (4 * 2)), (DimENR_CBW.Value * 2.6666) / 3.5)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Hinge2") = cb
            End If

            ' support3
            If ((DimENR_CBW.Value * 2.6666) / 3 > 0) Then
                ' Construct Support3
                tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / (3 * 2), (DimENR_L.Value / (5 * 2)) + ((DimENR_CBW.Value * 2.6666) / 3), (-(DimENR_H.Value / 2.5) / 3))
                ' Support3 writes W/1.8 directly where Support2 writes W/(1 + 4/5). Both equal
                ' W/1.8, so the two blocks are the same size.
                tmpVecRot = New Vector(0, 0, 0)
                matrix = GetTransformationMatrix(tmpVec, tmpVecRot)
                matrix = matrix4 * matrix
                matrix = matrix3 * matrix
                matrix = matrix1 * matrix
                helper.SetActiveMatrix(New Matrix4X4()) 'local=global
                collectionCB = New Collection(Of Position)()
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 5) / 2, -(((DimENR_CBW.Value * 2.6666) / 1.8) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 5 / 2, -(((DimENR_CBW.Value * 2.6666) / 1.8) / 2)))
                collectionCB.Add(New Position(0.0, DimENR_L.Value / 5 / 2, ((DimENR_CBW.Value * 2.6666) / 1.8) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 5) / 2, ((DimENR_CBW.Value * 2.6666) / 1.8) / 2))
                collectionCB.Add(New Position(0.0, -(DimENR_L.Value / 5) / 2, -(((DimENR_CBW.Value * 2.6666) / 1.8) / 2)))
                cb = New Projection3d(New LineString3d(collectionCB), New Vector(1, 0, 0), (DimENR_CBW.Value * 2.6666) / 3, True)
                cb.Transform(matrix)
                SimplePhysical.Outputs("Support3") = cb
            End If

            ' matrix1 to matrix4 are rebuilt below from the same expressions as above, so they
            ' take the same values.
            tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - ((DimENR_A.Value - (DimENR_CBW.Value * 2.6666)) / (7 * 2)), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix1 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix2 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector((DimENR_A.Value / 1.86), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix3 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix4 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - ((DimENR_A.Value - (DimENR_CBW.Value * 2.6666)) / (7 * 2)), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix1 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix2 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector((DimENR_A.Value / 1.86), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix3 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix4 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - ((DimENR_A.Value - (DimENR_CBW.Value * 2.6666)) / (7 * 2)), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix1 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix2 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector((DimENR_A.Value / 1.86), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix3 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix4 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - ((DimENR_A.Value - (DimENR_CBW.Value * 2.6666)) / (7 * 2)), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix1 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix2 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector((DimENR_A.Value / 1.86), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix3 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix4 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(-(DimENR_CBW.Value * 2.6666) / 2 - ((DimENR_A.Value - (DimENR_CBW.Value * 2.6666)) / (7 * 2)), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix1 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix2 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector((DimENR_A.Value / 1.86), 0, 0)
            tmpVecRot = New Vector(0, 0, 0)
            matrix3 = GetTransformationMatrix(tmpVec, tmpVecRot)

            tmpVec = New Vector(0, (DimENR_CBW.Value / 1.135) - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            tmpVecRot = New Vector(35 * Math.PI / 180, 0, 0)
            matrix4 = GetTransformationMatrix(tmpVec, tmpVecRot)

        Catch ex As Exception
            ' Rethrowing with a bare Throw keeps the original exception and stack trace for the
            ' caller.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Runs on each evaluation of the occurrence. For each of DatumPoint1, CablePort1 and
    ''' CablePort2 it skips the output if the user deleted it, creates it if no output exists yet,
    ''' and otherwise re-evaluates it unless the user controls its behavior. CanDeleteIndependently
    ''' then follows that user-control flag.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' _equipment is assigned first inside the Try because CreateCablePort1/2 and
        ' EvaluateCablePort1/2 read its part number and matrix. If the cast fails, the exception
        ' is rethrown.
        Try
            ' Get the Equipment object
            _equipment = CType(Occurrence, Equipment)

            '  Set the outputs
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A missing output is created and placed. An existing output is refreshed only
                ' when IsBehaviorControlledByUser is false, so a user-edited placement is left
                ' alone.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Recomputed on every pass, so handing control back to the system also withdraws
                ' independent deletion.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    ' Creation also computes placement, because CreateCablePort1 calls
                    ' EvaluateCablePort1 before returning.
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                ' Same rule as the datum: only a user-controlled port can be deleted on its own.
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


            ' Set the WeightCG
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Creates cable port 1 on the equipment with the equipment's part number and links the
    ''' constraint's reference geometry to CablePort1.Output. It then runs EvaluateCablePort1, so
    ''' the port has a location and normal before it is returned.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 1, _equipment)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim portBo As BusinessObject = port
        EvaluateCablePort1(portBo)
        Return portBo
    End Function
    ''' <summary>
    ''' Places cable port 1 at the local offset (0, -HU/2, -(H/2 + (HB - H)*1.04)), about (0,
    ''' -0.00635, -0.0853281) with defaults. That Z offset is minus half the hub length. The same
    ''' π/2 Y rotation as the hub maps local X to -Z.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        ' The placement type is set to NotSet, and Location and NormalVector are then assigned
        ' directly below.
        port.PortConstraint.PortPlacementType = PortPlacementType.NotSet

        ' Get world tranformation matrix of the port
        Dim tmpVec As New Vector(0, -(DimENR_HU.Value / 2), -(DimENR_H.Value / 2) - ((DimENR_HB.Value - DimENR_H.Value) * 1.04))
        Dim tmpVecRot As New Vector(0, 1.5707963267948966, 0)
        ' Putting the equipment's world matrix on the left turns the local placement into world
        ' coordinates. The location is the composed origin, and the normal is its X axis, which is
        ' the equipment's -Z direction.
        Dim ortn As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(tmpVec, tmpVecRot)

        ' Set the location of the port
        port.Location = ortn.Origin

        ' Set the normal vector of the port
        port.NormalVector = ortn.XAxis
    End Sub
    ''' <summary>
    ''' Same steps as CreateCablePort1, using port index 2 and CablePort2's output as the reference
    ''' geometry.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 2, _equipment)
        port.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim portBo As BusinessObject = port
        EvaluateCablePort2(portBo)
        Return portBo
    End Function
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.NotSet

        ' Get world tranformation matrix of the port
        Dim tmpVec As New Vector(0, -(DimENR_HU.Value / 2), (DimENR_H.Value / 2) + ((DimENR_HB.Value - DimENR_H.Value) * 1.04))
        ' Port 2 differs from port 1 only in the sign of the Z offset, +0.0853281 with defaults.
        ' It uses the same π/2 Y rotation, so its normal is also the equipment's -Z direction.
        Dim tmpVecRot As New Vector(0, 1.5707963267948966, 0)
        Dim ortn As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(tmpVec, tmpVecRot)

        ' Set the location of the port
        port.Location = ortn.Origin

        ' Set the normal vector of the port
        port.NormalVector = ortn.XAxis
    End Sub
    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the local origin and then positions it through
    ''' EvaluateDatumPoint1.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim childPos As New Position(0.0, 0.0, 0.0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", 256, AxisDirection.EndE1toE2, childPos)
        Dim shapeBO As BusinessObject = shape
        EvaluateDatumPoint1(shapeBO)
        Return shapeBO
    End Function
    ''' <summary>
    ''' Pins the datum shape at (0, 0, 0) relative to its parent equipment, so it follows the
    ''' equipment's placement on every re-evaluation.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim shape As GenericShape = CType(businessObject, GenericShape)
        Dim childPos As New Position(0.0, 0.0, 0.0)
        SetChildPositonRelativeToParent(shape, childPos)
    End Sub
    ''' <summary>
    ''' Returns Math.Atan of d in radians, in the range -π/2 to π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ArcTan = Math.Atan(d)
    End Function
#Region "ICustomWeightCG Implementations"

    ''' <summary>
    ''' Implementation of ICustomWeightCG's EvaluateWeightCG method
    ''' This method is executed by SP3D
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region
    ''' <summary>
    ''' Plain data holder filled from a PipePortDef; each field takes the matching definition value
    ''' at construction.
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
        ''' Copies the port definition field by field. FlangeProjection and SeatingDepth take the
        ''' offset and depth values only for termination class 5, and both are 0 otherwise.
        ''' FlowDirection is converted with CInt, and NPD is split into its size and unit text.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            If pipePortDef.TerminationClass = 5 Then ' Is Slipon Termination
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            Me.FlowDirection = CInt(pipePortDef.FlowDirection)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The size is stored without units, so NPDUnitType must be read alongside it.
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

End Class
