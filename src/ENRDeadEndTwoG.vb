' Builds the parametric shape of a piece of equipment from eight dimension inputs, and places a
' datum point and a cable port on it. ConstructOutputs turns the inputs into cylinders and
' extruded rectangles. Each one is placed by a 4×4 matrix from GetTransformationMatrix, sometimes
' chained with shared group offsets, and stored as a named output of the Physical aspect.
' EvaluateAssembly separately creates or re-evaluates the two assembly outputs. It must set the
' _equipment field before the cable port helpers run, because they read its part and matrix. All
' shapes and the port are computed from the same Value fields, so changing one input moves every
' piece derived from it.
Imports System.Collections.ObjectModel

Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

<CacheOption(CType(4, CacheOptionType))> <VariableOutputs()>
<SymbolVersion("1.0.0.0")> Public Class ENRDeadEndTwoG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Private Members"
    ''' <summary>
    ''' Holds the occurrence cast to Equipment. It is assigned at the start of EvaluateAssembly and
    ''' read by CreateCablePort1 and EvaluateCablePort1, so those two must only run after that
    ''' assignment.
    ''' </summary>
    Dim _equipment As Equipment
#End Region

#Region "Input Parameters"
    ''' <summary>
    ''' Inputs are declared in index order: the catalog part first, then the eight dimensions. Each
    ''' InputDouble carries a name, a description and a default value, and the geometry code reads
    ''' them only through their Value property.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' The worked numbers in the comments below use these defaults, for example BW·1.333 =
    ''' 0.088877775, TH − H = 0.04206875, L/2.5 = 0.06985 and L/32 ≈ 0.005457.
    ''' </summary>
    <InputDouble(2, "DimENR_BD", "Bolt Diameter", 0.00873125)> Public DimENR_BD As InputDouble
    <InputDouble(3, "DimENR_BW", "Bolt Horizontal Distance", 0.066675)> Public DimENR_BW As InputDouble
    <InputDouble(4, "DimENR_H", "Enclosure Height", 0.12938125)> Public DimENR_H As InputDouble
    <InputDouble(5, "DimENR_HB", "Bolt Vertical Distance", 0.149225)> Public DimENR_HB As InputDouble
    ''' <summary>
    ''' HU is used both as the Hub radius (HU/2) and as the Y offset of the Hub and of the cable
    ''' port.
    ''' </summary>
    <InputDouble(6, "DimENR_HU", "Hub Size", 0.0127)> Public DimENR_HU As InputDouble
    <InputDouble(7, "DimENR_L", "Enclosure Length", 0.174625)> Public DimENR_L As InputDouble
    ''' <summary>
    ''' The Hub is only built when TH is greater than H. Many offsets use (TH − H)/2, and the sum
    ''' H/2 + (TH − H)/2 collapses to TH/2.
    ''' </summary>
    <InputDouble(8, "DimENR_TH", "Total Height", 0.17145)> Public DimENR_TH As InputDouble
    ''' <summary>
    ''' A is the extrusion length of the Body, and it also sets the X shifts used by tempMatrix1 and
    ''' tempMatrix6.
    ''' </summary>
    <InputDouble(9, "DimENR_A", "A", 0.19210655)> Public DimENR_A As InputDouble
#End Region

#Region "Outputs"
    ''' <summary>
    ''' DatumPoint1 and CablePort1 are filled in EvaluateAssembly, unlike the Physical shapes, which
    ''' ConstructOutputs stores under string keys.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Receives each shape under its own key, such as Bolt, Body or Hinge2. A shape whose guard
    ''' fails is not stored during that run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))> Public SimplePhysical As AspectDefinition
#End Region

    Public Sub New()
        'The parameter-less constructor  is required for Server execution.
    End Sub

    ''' <summary>
    ''' Turns a translation and X/Y/Z rotation angles in radians into a 4×4 placement matrix. It
    ''' first forms a unit quaternion and then expands it into a rotation block. With no As clause
    ''' the function's declared type is Object, which is why EvaluateCablePort1 wraps the result in
    ''' CType. Every call in this file sets at most one angle to a non-zero value, so the order in
    ''' which the three rotations combine never changes a result here.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        ' Half-angles are needed because a quaternion for a turn by θ carries sin(θ/2) and
        ' cos(θ/2). The X, Y and Z angles feed s1/c1, s2/c2 and s3/c3 respectively.
        Dim s2 As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim c2 As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim s3 As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim c3 As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim s1 As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim c1 As Double = System.Math.Cos(eulerAngles.X / 2)

        Dim c2c3 As Double = c2 * c3
        Dim s2s3 As Double = s2 * s3

        ' Quaternion components of the combined rotation. Example: for rotation (0, 0, π/2), s1 =
        ' s2 = 0 and s3 = c3 ≈ 0.7071, so qx = qy = 0 and qz = qw ≈ 0.7071.
        Dim qx As Double = s1 * c2c3 - c1 * s2s3
        Dim qy As Double = c1 * s2 * c3 + s1 * c2 * s3
        Dim qz As Double = c1 * c2 * s3 - s1 * s2 * c3
        Dim qw As Double = c1 * c2c3 + s1 * s2s3

        Dim transformationMatrix As New Matrix4X4
        ' Slots 0–2, 4–6 and 8–10 form the 3×3 rotation. Continuing the example: slot 0 = 0.5 −
        ' 0.5 = 0, slot 1 = 2·0.7071·0.7071 = 1, slot 4 = −1 and slot 10 = 1. So X maps to Y and Y
        ' maps to −X, a right-handed quarter turn about Z.
        transformationMatrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        transformationMatrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        transformationMatrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        ' Slots 3, 7 and 11 stay zero and slot 15 is one, so the matrix is a pure rotation plus
        ' translation. The translation goes into slots 12–14.
        transformationMatrix.SetIndexValue(3, 0)
        transformationMatrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        transformationMatrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        transformationMatrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        transformationMatrix.SetIndexValue(7, 0)
        transformationMatrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        transformationMatrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        transformationMatrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        transformationMatrix.SetIndexValue(11, 0)
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(15, 1)
        Return transformationMatrix
    End Function

#Region "Evaluate"
    ''' <summary>
    ''' Builds every Physical shape the same way: compute a local translation and rotation, turn
    ''' them into a matrix, optionally chain it with group offsets, create the primitive, then call
    ''' Transform to place it. Each block is guarded by a positive-size test on a derived dimension,
    ''' so a zero or negative input skips that shape.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        Try

            ' One helper creates all cylinders. Its active matrix is reset before each shape, so
            ' no placement carries over from the previous block and Transform alone decides where
            ' the cylinder ends up.
            Dim sg As SymbolGeometryHelper = New SymbolGeometryHelper()

            Dim ob As BusinessObject
            Dim g3d As Geometry3d

            Dim tempMatrix As New Matrix4X4
            Dim translation As Vector
            Dim rotation As Vector
            Dim tempMatrix1 As New Matrix4X4
            Dim tempMatrix3 As New Matrix4X4
            Dim tempMatrix6 As New Matrix4X4
            Dim tempMatrix13 As New Matrix4X4

            ' The guard L/24 > 0 is true exactly when L > 0. Bolt sits at (BW/2, −L/24, −HB/2)
            ' with a quarter turn about Z.
            If DimENR_L.Value / 24.0 > 0 Then
                translation = New Vector(DimENR_BW.Value / 2, -DimENR_L.Value / 24, -DimENR_HB.Value / 2)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)

                sg.SetActiveMatrix(New Matrix4X4())

                ' The radius is half of BD and the length is L/24, about 0.007276 with the
                ' defaults.
                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value / 2, DimENR_L.Value / 24)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt") = g3d
            End If

            ' Same construction as Bolt, with the signs of X and Z swapped, so Bolt2 lands at the
            ' diagonally opposite corner (−BW/2, −L/24, +HB/2).
            If DimENR_L.Value / 24.0 > 0 Then
                translation = New Vector(-DimENR_BW.Value / 2, -DimENR_L.Value / 24, DimENR_HB.Value / 2)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value / 2, DimENR_L.Value / 24)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt2") = g3d
            End If

            ' BoltPlacement is a rectangle L/32 wide in Y and (TH − H)/2 tall in Z, extruded along
            ' +X by BW·1.333/4. Its Z offset simplifies to TH/2 − (TH − H)/4, which with the
            ' defaults is 0.085725 − 0.0105172 ≈ 0.0752.
            If (DimENR_BW.Value * 1.333 / 4.0) > 0 Then
                translation = New Vector(-DimENR_BW.Value * 1.333 / 2, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2 + DimENR_TH.Value)
                rotation = New Vector(0, 0, 0)
                tempMatrix = GetTransformationMatrix(translation, rotation)

                sg.SetActiveMatrix(New Matrix4X4())
                ' Five points close the rectangle by repeating the first corner. The profile is
                ' centred on Y = 0 and Z = 0, and the translation's −L/64 in Y shifts it so it
                ' spans Y from −L/32 to 0.
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 32 / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 32 / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 32) / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                ' The profile lies in the plane X = 0 and is extruded along (1, 0, 0), so the
                ' translation's X value is where the extrusion starts. Here it runs from
                ' −BW·1.333/2 to −BW·1.333/4, about −0.0444 to −0.0222.
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimENR_BW.Value * 1.333 / 4.0, True)
                g3d.Transform(tempMatrix)

                SimplePhysical.Outputs("BoltPlacement") = g3d

            End If
            ' BoltPlacement2 reuses the same profile but starts at X = 0 and is twice as long
            ' (BW·1.333/2). Its Z offset is mirrored: (TH − H)/4 − TH/2, about −0.0752 with the
            ' defaults.
            If (DimENR_BW.Value * 1.333 / 2.0) > 0 Then
                translation = New Vector(0, -(DimENR_L.Value / 32) / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2 + DimENR_H.Value / 2 + (DimENR_TH.Value - DimENR_H.Value) / 2 - DimENR_TH.Value)
                rotation = New Vector(0, 0, 0)
                tempMatrix = GetTransformationMatrix(translation, rotation)

                sg.SetActiveMatrix(New Matrix4X4())
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 32 / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 32 / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 32) / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimENR_BW.Value * 1.333 / 2.0, True)
                g3d.Transform(tempMatrix)

                SimplePhysical.Outputs("BoltPlacement2") = g3d
            End If

            ' The Hub only exists when TH > H. The quarter turn about Y and the Y offset −HU/2 are
            ' the same ones EvaluateCablePort1 uses, which keeps the cable port lined up with this
            ' shape.
            If (DimENR_TH.Value - DimENR_H.Value) / 2.0 > 0 Then
                translation = New Vector(0, -DimENR_HU.Value / 2, -DimENR_H.Value / 2)
                rotation = New Vector(0, Math.PI / 2, 0)
                tempMatrix = GetTransformationMatrix(translation, rotation)

                sg.SetActiveMatrix(New Matrix4X4())

                ' The radius is HU/2 (0.00635) and the length is (TH − H)/2 (0.021034375), placed
                ' at Z = −H/2.
                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_HU.Value / 2, (DimENR_TH.Value - DimENR_H.Value) / 2)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Hub") = g3d
            End If

            ' tempMatrix1 is the shared X shift for the Body and every piece built after it:
            ' −(BW·1.333/2 + (A − BW·1.333)/14). With the defaults this is −(0.044439 + 0.007373)
            ' = −0.051812. It is computed outside any guard because later blocks chain it even
            ' when the Body itself is skipped.
            translation = New Vector(-DimENR_BW.Value * 1.333 / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix1 = GetTransformationMatrix(translation, rotation)

            ' The Body is the only shape guarded on A, and its extrusion length is A itself.
            If (DimENR_A.Value > 0) Then
                translation = New Vector(-DimENR_BW.Value * 1.333 / 2, -(DimENR_L.Value / 2.5) / 2, 0)
                rotation = New Vector(0, 0, 0)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                ' The local placement is multiplied after tempMatrix1 here and in every later
                ' block. Matrix products do not commute in general, so keep this order when adding
                ' pieces to the group.
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 2.5 / 2, -DimENR_H.Value / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 2.5 / 2, DimENR_H.Value / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, DimENR_H.Value / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2, False))

                ' The Body profile is L/2.5 by H (0.06985 by 0.12938 with the defaults). The Y
                ' offset makes it span −L/2.5 to 0, and it is extruded along X by A, starting at
                ' −BW·1.333/2.
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimENR_A.Value, True)
                g3d.Transform(tempMatrix)

                SimplePhysical.Outputs("Body") = g3d
            End If
            ' Bolt3 to Bolt6 form a 2×2 pattern at X = ±BW/2 and Z = ±H/2.4 (±0.053909 with the
            ' defaults). All four sit at Y = −L/2.5 − L/32, just beyond the Body's −Y face at
            ' −L/2.5, and their radius is 1.2 times the Bolt radius.
            If (DimENR_L.Value / 32.0) > 0 Then
                translation = New Vector(DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, DimENR_H.Value / 2.4)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_L.Value / 32)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt3") = g3d
            End If
            If (DimENR_L.Value / 32.0) > 0 Then
                translation = New Vector(-DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, DimENR_H.Value / 2.4)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_L.Value / 32)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt4") = g3d
            End If
            If (DimENR_L.Value / 32.0) > 0 Then
                translation = New Vector(-DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, -DimENR_H.Value / 2.4)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_L.Value / 32)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt5") = g3d
            End If

            If (DimENR_L.Value / 32.0) > 0 Then
                translation = New Vector(DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, -DimENR_H.Value / 2.4)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_L.Value / 32)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt6") = g3d
            End If
            ' Support is an L/7.2 by H/1.5 rectangle. It starts at minus half its own extrusion
            ' length, BW·1.333/1.3, so it is centred on X = 0 before the shared shift. It spans Y
            ' from −L/2.5 − L/7.2 to −L/2.5, which puts it directly against the Body's −Y face.
            If (DimENR_BW.Value * 1.333 / 1.3) > 0 Then
                translation = New Vector(-DimENR_BW.Value * 1.333 / 1.3 / 2, -(DimENR_L.Value / 7.2) / 2 - DimENR_L.Value / 2.5, 0)
                rotation = New Vector(0, 0, 0)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -(DimENR_L.Value / 7.2) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 7.2 / 2, -(DimENR_H.Value / 1.5) / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 7.2 / 2, DimENR_H.Value / 1.5 / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 7.2) / 2, DimENR_H.Value / 1.5 / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 7.2) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimENR_BW.Value * 1.333 / 1.3, True)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Support") = g3d

            End If

            'End port (Body 2) :
            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            ' tempMatrix3 places the Body2, Cap and Hinge group at Y = HB/(4·1.42) − L and Z =
            ' BW·1.333/(1.2·2.83) − TH/2, about −0.14835 and −0.05955 with the defaults, tilted
            ' π/4 about X. Like tempMatrix1, it is built outside the guards below.
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix3 = GetTransformationMatrix(translation, rotation)

            ' Body2 is a cylinder of radius BW·1.333/1.3/2 (≈ 0.034184) and length HB/2.025 (≈
            ' 0.073691). It is offset HB/4 along Y, the same distance as the Cap's length.
            If (DimENR_HB.Value / 2.025) > 0 Then
                translation = New Vector(0, DimENR_HB.Value / 4.0, 0)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                ' The local matrix is combined with tempMatrix3 first and then with tempMatrix1.
                ' Reordering these products would place the piece elsewhere.
                tempMatrix = tempMatrix3 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BW.Value * 1.333 / 1.3 / 2, DimENR_HB.Value / 2.025)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Body2") = g3d
            End If

            ' The Cap has no local offset, and its radius is slightly larger than Body2's:
            ' BW·1.333/1.2/2 ≈ 0.037032 against ≈ 0.034184.
            If (DimENR_HB.Value / 4.0) > 0 Then
                translation = New Vector(0, 0, 0)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix3 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BW.Value * 1.333 / 1.2 / 2, DimENR_HB.Value / 4)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Cap") = g3d
            End If

            ' The Hinge's Z offset equals Body2's radius plus the Hinge's own radius BD/2
            ' (0.034184 + 0.004366 ≈ 0.038549). Its X offset is minus half its length, so it is
            ' centred on X = 0 before the group transforms.
            If (DimENR_BW.Value * 1.333 / 1.2 / 2.0) > 0 Then
                translation = New Vector(-(DimENR_BW.Value * 1.333 / 1.2 / 2) / 2, DimENR_HB.Value / 4, DimENR_BW.Value * 1.333 / 1.3 / 2 + DimENR_BD.Value / 2)
                rotation = New Vector(0, 0, 0)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix3 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value / 2, DimENR_BW.Value * 1.333 / 1.2 / 2)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Hinge") = g3d
            End If

            ' tempMatrix6 shifts a second copy of the bolt, support and end groups along +X by
            ' A/1.86, about 0.103283 with the defaults. These copies chain tempMatrix6 between
            ' their local matrix and tempMatrix1.
            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix6 = GetTransformationMatrix(translation, rotation)
            ' Bolt10, Bolt7, Bolt8 and Bolt9 repeat the Bolt6, Bolt3, Bolt4 and Bolt5 positions
            ' exactly; the only difference is the extra tempMatrix6 shift.
            If (DimENR_L.Value / 32.0) > 0 Then
                translation = New Vector(DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, -DimENR_H.Value / 2.4)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                ' The order is local matrix, then tempMatrix6, then tempMatrix1. This matches
                ' every other block in the second copy.
                tempMatrix = tempMatrix6 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_L.Value / 32)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt10") = g3d
            End If

            If (DimENR_L.Value / 32.0) > 0 Then
                translation = New Vector(DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, DimENR_H.Value / 2.4)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix6 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_L.Value / 32)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt7") = g3d
            End If
            If (DimENR_L.Value / 32.0) > 0 Then
                translation = New Vector(-DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, DimENR_H.Value / 2.4)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix6 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_L.Value / 32)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt8") = g3d
            End If
            If (DimENR_L.Value / 32.0) > 0 Then
                translation = New Vector(-DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, -DimENR_H.Value / 2.4)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix6 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value * 1.2 / 2, DimENR_L.Value / 32)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Bolt9") = g3d
            End If
            ' Support2 has the same profile, length and local offset as Support, with the
            ' tempMatrix6 shift added.
            If (DimENR_BW.Value * 1.333 / 1.3) > 0 Then
                translation = New Vector(-DimENR_BW.Value * 1.333 / 1.3 / 2, -(DimENR_L.Value / 7.2) / 2 - DimENR_L.Value / 2.5, 0)
                rotation = New Vector(0, 0, 0)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix6 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())
                Dim points As New Collection(Of Position)
                points.Add(New Position(0, -(DimENR_L.Value / 7.2) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 7.2 / 2, -(DimENR_H.Value / 1.5) / 2, False))
                points.Add(New Position(0, DimENR_L.Value / 7.2 / 2, DimENR_H.Value / 1.5 / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 7.2) / 2, DimENR_H.Value / 1.5 / 2, False))
                points.Add(New Position(0, -(DimENR_L.Value / 7.2) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                g3d = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimENR_BW.Value * 1.333 / 1.3, True)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Support2") = g3d
            End If


            'End Port (Body 3) :
            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            ' tempMatrix13 is built from the same translation and π/4 tilt as tempMatrix3. As a
            ' result, Body3, Cap2 and Hinge2 reproduce the Body2 group's local layout, moved along
            ' X by tempMatrix6.
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix13 = GetTransformationMatrix(translation, rotation)

            If (DimENR_HB.Value / 2.025) > 0 Then
                translation = New Vector(0, DimENR_HB.Value / 4.0, 0)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                ' This is a three-level chain: the local matrix, then tempMatrix13, then
                ' tempMatrix6 and finally tempMatrix1.
                tempMatrix = tempMatrix13 * tempMatrix
                tempMatrix = tempMatrix6 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BW.Value * 1.333 / 1.3 / 2, DimENR_HB.Value / 2.025)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Body3") = g3d
            End If

            ' Cap2 has the same radius, length and zero local offset as Cap, inside the second
            ' group's chain.
            If (DimENR_HB.Value / 4.0) > 0 Then
                translation = New Vector(0, 0, 0)
                rotation = New Vector(0, 0, Math.PI / 2)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix13 * tempMatrix
                tempMatrix = tempMatrix6 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BW.Value * 1.333 / 1.2 / 2, DimENR_HB.Value / 4)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Cap2") = g3d
            End If

            ' Hinge2 uses the same Body2-radius-plus-BD/2 Z offset as Hinge, inside the second
            ' group's chain.
            If (DimENR_BW.Value * 1.333 / 1.2 / 2.0) > 0 Then
                translation = New Vector(-(DimENR_BW.Value * 1.333 / 1.2 / 2) / 2, DimENR_HB.Value / 4, DimENR_BW.Value * 1.333 / 1.3 / 2 + DimENR_BD.Value / 2)
                rotation = New Vector(0, 0, 0)
                tempMatrix = GetTransformationMatrix(translation, rotation)
                tempMatrix = tempMatrix13 * tempMatrix
                tempMatrix = tempMatrix6 * tempMatrix
                tempMatrix = tempMatrix1 * tempMatrix

                sg.SetActiveMatrix(New Matrix4X4())

                g3d = sg.CreateCylinder(Me.OccurrenceConnection, DimENR_BD.Value / 2, DimENR_BW.Value * 1.333 / 1.2 / 2)
                g3d.Transform(tempMatrix)
                SimplePhysical.Outputs("Hinge2") = g3d
            End If

            translation = New Vector(-DimENR_BW.Value * 1.333 / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix6 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix13 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(-DimENR_BW.Value * 1.333 / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix6 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix13 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(-DimENR_BW.Value * 1.333 / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix6 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix13 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(-DimENR_BW.Value * 1.333 / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix6 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix13 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(-DimENR_BW.Value * 1.333 / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix6 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix13 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(-DimENR_BW.Value * 1.333 / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix1 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix3 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            rotation = New Vector(0, 0, 0)
            tempMatrix6 = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, DimENR_HB.Value / 4.0 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            rotation = New Vector(Math.PI / 4, 0, 0)
            tempMatrix13 = GetTransformationMatrix(translation, rotation)

        Catch ex As System.Exception

            ' A bare Throw rethrows the caught exception with its original stack trace; nothing is
            ' recovered here.
            Throw
        End Try

    End Sub
#End Region
#Region "Evaluate Assembly"
    ''' <summary>
    ''' Runs the create-or-update cycle for the two assembly outputs. For each output the user has
    ''' not deleted, a missing output is created, while an existing one is only re-evaluated if the
    ''' assembly still controls it. Outputs under user control therefore keep their edits.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            'Cast the equipment for member variable
            _equipment = CType(Occurrence, Equipment)

            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                'An output can ONLY be deletable if the assembly doesn't control the behaviour
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same pattern as DatumPoint1. The cable port helpers read _equipment, which must
            ' already be assigned at the top of this method.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                'An output can ONLY be deletable if the assembly doesn't control the behaviour
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            EvaluateWeightCG(Occurrence)

        Catch ex As System.Exception

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the port from the equipment's part number with index 1, passing _equipment. It runs
    ''' EvaluateCablePort1 once so the new port is already placed before it is returned and stored
    ''' in CablePort1.Output.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        EvaluateCablePort1(cablePort)
        Return cablePort
    End Function

    ''' <summary>
    ''' Recomputes the port's placement from the current inputs and the equipment's matrix. This
    ''' runs both on creation and on every re-evaluation, so placement changes belong here rather
    ''' than in CreateCablePort1.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim translation As Vector
        Dim rotation As Vector
        ' The local position (0, −HU/2, −H/2 − (TH − H)/2) simplifies to Z = −TH/2, which is
        ' −0.085725 with the defaults. It matches the Hub's Y offset and lies (TH − H)/2 below the
        ' Hub's Z offset of −H/2.
        translation = New Vector(0, -DimENR_HU.Value / 2, -DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
        rotation = New Vector(0, Math.PI / 2, 0)
        ' Multiplying by _equipment.Matrix turns the local placement into model coordinates, so
        ' the port follows the equipment when it moves or rotates. The local rotation is a quarter
        ' turn about Y, which in a right-handed frame carries the X direction to (0, 0, −1).
        Dim tempMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, rotation), Matrix4X4)
        ' The location is the combined matrix's origin and the normal is its X axis, so the
        ' quarter turn above decides which way the port faces.
        cablePort.Location = tempMatrix.Origin
        cablePort.NormalVector = tempMatrix.XAxis

    End Sub
#End Region
#Region "DatumPoint1"
    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the local origin, then runs EvaluateDatumPoint1
    ''' so that creation and re-evaluation share one placement rule.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim position As New Position(0, 0, 0)
        Dim genericShape As GenericShape = CreateDatumShape("DatumPoint1",
                                                            CType(256, AspectID),
                                                            CType(0, AxisDirection),
                                                            position,
                                                            False)
        EvaluateDatumPoint1(genericShape)
        Return genericShape
    End Function

    ''' <summary>
    ''' Resets the shape to the parent's origin, (0, 0, 0) in local terms, each time the assembly
    ''' re-evaluates it.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim geometric As GenericShape = CType(businessObject, GenericShape)
        Dim position As New Position(0, 0, 0)
        SetChildPositonRelativeToParent(geometric, position)
    End Sub
#End Region
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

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

        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If

            Me.FlowDirection = pipePortDef.FlowDirection
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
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
