' Builds a parametric equipment symbol from nine double inputs and places a datum shape and two
' cable ports on the owning equipment. ConstructOutputs makes cylinders, rectangular prisms swept
' along +X and one torus. Each solid gets its position from GetTransformationMatrix and the shared
' frame matrices trMatrix2, trMatrix3 and trMatrix4, so those frames nest. EvaluateAssembly runs
' separately. It first stores the occurrence in _equipment, which the port and datum helpers then
' read. For each assembly output it then creates the child, re-evaluates it or leaves it alone,
' depending on whether the user deleted or controls it.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle

''' <summary>
''' The class attributes set its cache option and symbol version and mark it with
''' VariableOutputsAttribute. ConstructOutputs assigns only the physical outputs whose guards pass,
''' so the set of named solids changes with the inputs. The enum values here and elsewhere in the
''' class are raw integer casts, so keep them exactly as written.
''' </summary>
<Ingr.SP3D.Common.Middle.CacheOptionAttribute(CType(4, Ingr.SP3D.Common.Middle.CacheOptionType)), Ingr.SP3D.Common.Middle.VariableOutputsAttribute(), Ingr.SP3D.Common.Middle.Services.SymbolVersionAttribute("1.0.0.0")> _
Public Class LLA_PM

    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

    ''' <summary>
    ''' Assigned at the start of EvaluateAssembly from Occurrence. CreateCablePort1/2 read its part
    ''' number and use it as parent, and EvaluateCablePort1/2 read its Matrix. Those helpers
    ''' therefore rely on that assignment having run first. ConstructOutputs never touches this
    ''' field.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment

#Region "Input Definition"
    ''' <summary>
    ''' Each input attribute gives an index, a name, a description and a default. The catalog part
    ''' is index 1 and the doubles run from 2 to 10. The geometry and port code reads the doubles
    ''' only through .Value. The worked numbers in later comments use these defaults.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputCatalogPartAttribute(1)> _
    Public InputCatalogPart As Ingr.SP3D.Common.Middle.InputCatalogPart
    ''' <summary>
    ''' DimMLLA_A (default 0.80518) sets the overall span. Several parts sit at X = ±A/2, and the
    ''' LED extrusion is A − 4.32·H. The side length (A − B − 2·B/162)/2 comes to 0.038357 with the
    ''' defaults.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDoubleAttribute(2, "DimMLLA_A", "Length", 0.80518)> _
    Public DimMLLA_A As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' DimMLLA_H (default 0.06858) scales almost every cross-section, and a few sub-expressions
    ''' recur. H − H/1.8 − (H − H/1.5) reduces to H/9 (0.00762). H/1.8 plus that term reduces to
    ''' H/1.5 (0.04572). The same form ending in H/2 reduces to H/2 (0.03429).
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDoubleAttribute(3, "DimMLLA_H", "Height", 0.06858)> _
    Public DimMLLA_H As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' DimMLLA_PM_Ang is read in one place only, as the negated Z-slot angle of Connector6.
    ''' Connector6 is the single part placed without trMatrix2.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDoubleAttribute(4, "DimMLLA_PM_Ang", "Cable Angle", 0.34906585039887)> _
    Public DimMLLA_PM_Ang As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' DimMLLA_PM_B is the extrusion length of Body and Body2. Through (B − B/1.08)/12, which
    ''' equals B/162 (0.004442 at the default), it also sets the lengths of Terminal and Terminal3.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDoubleAttribute(5, "DimMLLA_PM_B", "B", 0.719582)> _
    Public DimMLLA_PM_B As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' DimMLLA_PM_C is subtracted from the X offsets of Bolt to Bolt4 and of the three Mount
    ''' prisms, so raising it shifts those parts toward −X.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDoubleAttribute(6, "DimMLLA_PM_C", "C", 0.10668)> _
    Public DimMLLA_PM_C As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' DimMLLA_PM_D puts trMatrix2 at X = D − A/2 and trMatrix3 at X = A/2 − D, and these two
    ''' offsets cancel. It also sets Connector6's length D/1.06 and CablePort2's X offset D − A.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDoubleAttribute(7, "DimMLLA_PM_D", "D", 0.30988)> _
    Public DimMLLA_PM_D As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' DimMLLA_PM_E feeds Connector4's length, E − A − H/21 − H/2.5 − H/3.5 − H/6, which is
    ''' 0.019558 by default. It also enters the X offsets of the torus and of Connector6. When E is
    ''' not far enough above A, Connector4 is left out.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDoubleAttribute(8, "DimMLLA_PM_E", "E", 0.88646)> _
    Public DimMLLA_PM_E As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' DimMLLA_PM_H lowers trMatrix2 by PM_H − 7·H/12 (0.098679 by default). It also sets
    ''' Pendant3's length PM_H/2.3, the Z of the upper bolts, and CablePort2's Z offset.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDoubleAttribute(9, "DimMLLA_PM_H", "H", 0.138684)> _
    Public DimMLLA_PM_H As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' DimMLLA_W sets the Y widths of the prisms: W for Body, W/1.75 for Body2, W/1.2 for Housing
    ''' and LED, and W/1.6 for Mount. It also sets the bolt spacing and the radius of Pendant3.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDoubleAttribute(10, "DimMLLA_W", "Width", 0.157988)> _
    Public DimMLLA_W As Ingr.SP3D.Common.Middle.InputDouble
#End Region

#Region "Output Definition"
    ''' <summary>
    ''' The three assembly outputs are numbered 1 to 3, and EvaluateAssembly manages each one
    ''' through its field. Each also carries a custom property management attribute that names an
    ''' interface and a raw status value.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.Services.AssemblyOutputAttribute(1, "DatumPoint1"), Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagementAttribute("IJUADATUMSHAPE", CType(0, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))> _
    Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    <Ingr.SP3D.Common.Middle.Services.AssemblyOutputAttribute(2, "CablePort1"), Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))> _
    Public CablePort1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    <Ingr.SP3D.Common.Middle.Services.AssemblyOutputAttribute(3, "CablePort2"), Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))> _
    Public CablePort2 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
#End Region

#Region "Aspect Definition"
    ''' <summary>
    ''' Every solid from ConstructOutputs is stored in this aspect's Outputs under a string key. A
    ''' part whose guard fails leaves its key unassigned.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.AspectAttribute("Physical", "Physical Aspect", CType(1, Ingr.SP3D.Common.Middle.AspectID))> _
    Public SimplePhysical As Ingr.SP3D.Common.Middle.AspectDefinition
#End Region
    ''' <summary>
    ''' Turns three angles and a translation into a rigid transform. The half angles become a unit
    ''' quaternion (w, x, y, z), taking the Y component first, Z second and X third. The quaternion
    ''' is then expanded into the rotation terms at indexes 0–2, 4–6 and 8–10. Indexes 3, 7 and 11
    ''' are zero, the translation fills 12–14, and index 15 is 1. With all angles zero, w = 1, so
    ''' the rotation block is the identity.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Ingr.SP3D.Common.Middle.Vector, ByVal eulerAngles As Ingr.SP3D.Common.Middle.Vector)
        Dim s1 As Double = System.Math.Sin(eulerAngles.Y / 2.0)
        Dim c1 As Double = System.Math.Cos(eulerAngles.Y / 2.0)
        Dim s2 As Double = System.Math.Sin(eulerAngles.Z / 2.0)
        Dim c2 As Double = System.Math.Cos(eulerAngles.Z / 2.0)
        Dim s3 As Double = System.Math.Sin(eulerAngles.X / 2.0)
        Dim c3 As Double = System.Math.Cos(eulerAngles.X / 2.0)
        Dim c1c2 As Double = c1 * c2
        Dim s1s2 As Double = s1 * s2
        ' Example with angles (0, π, 0): s1 = 1 and c1 = 0, while s2 = s3 = 0 and c2 = c3 = 1.
        ' That gives x = 0, y = 1, z = 0 and w = 0. The diagonal entries at indexes 0, 5 and 10
        ' then come out as −1, 1, −1 and the other rotation entries are 0, which is a half turn
        ' about Y. Terminal2, Terminal3 and Connector6 use this turn.
        Dim x As Double = s3 * c1c2 - c3 * s1s2
        Dim y As Double = c3 * s1 * c2 + s3 * c1 * s2
        Dim z As Double = c3 * c1 * s2 - s3 * s1 * c2
        Dim w As Double = c3 * c1c2 + s3 * s1s2

        Dim transformationMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4
        ' With angles (0, π/2, 0), w = y = √2/2 and x = z = 0. That makes index 2 = −1, index 8 =
        ' 1 and index 5 = 1, with indexes 0 and 10 equal to 0. CablePort1 and the Pendant use this
        ' matrix, and the bolts use its −π/2 counterpart.
        transformationMatrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        transformationMatrix.SetIndexValue(1, 2.0 * x * y + 2.0 * w * z)
        transformationMatrix.SetIndexValue(2, 2.0 * x * z - 2.0 * w * y)
        transformationMatrix.SetIndexValue(3, 0.0)
        transformationMatrix.SetIndexValue(4, 2.0 * x * y - 2.0 * w * z)
        transformationMatrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        transformationMatrix.SetIndexValue(6, 2.0 * y * z + 2.0 * w * x)
        transformationMatrix.SetIndexValue(7, 0.0)
        transformationMatrix.SetIndexValue(8, 2.0 * x * z + 2.0 * w * y)
        transformationMatrix.SetIndexValue(9, 2.0 * y * z - 2.0 * w * x)
        transformationMatrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        transformationMatrix.SetIndexValue(11, 0.0)
        ' The translation is stored as given and is not rotated by the angles here. How it
        ' combines with the other frames depends only on the order in which callers multiply.
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(15, 1.0)

        ''Return matrix
        Return transformationMatrix
    End Function
    ''' <summary>
    ''' Builds each physical part in turn with the same steps. It computes a local offset and
    ''' angles, gets a matrix, and multiplies the shared frames onto its left. It then resets the
    ''' helper's active matrix, creates the primitive, transforms it once and stores it under its
    ''' key. The full matrix must be composed before Transform runs, because each primitive is
    ''' transformed only once.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim symbolGeometryHelper As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            Dim translationOrigin As Ingr.SP3D.Common.Middle.Vector
            Dim rotationOrigin As Ingr.SP3D.Common.Middle.Vector

            Dim geometry As Ingr.SP3D.Common.Middle.Geometry3d
            Dim torus As Ingr.SP3D.Common.Middle.Geometry3d

            ' trMatrix is overwritten for every part. trMatrix2, trMatrix3 and trMatrix4 are each
            ' assigned once and then only read, so every part built on them moves together when
            ' the inputs that define a frame change.
            Dim trMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim trMatrix2 As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim trMatrix3 As New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim trMatrix4 As New Ingr.SP3D.Common.Middle.Matrix4X4

            ' Each guard here tests the same expression that later serves as that part's length or
            ' extrusion distance. A zero or negative dimension therefore skips the part instead of
            ' creating it. D/1.06 > 0 holds exactly when D > 0.
            If DimMLLA_PM_D.Value / 1.06 > 0 Then
                ' Connector6's X offset reduces to D + E − A − H/9 − H/2.5 + H/21.6 − B/81. With
                ' the defaults that is 0.39116 − 0.00762 − 0.027432 + 0.003175 − 0.008884 =
                ' 0.350399. Y is −1.55·H/1.8 = −0.059055 and Z is −PM_H/1.91 = −0.072609.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_PM_D.Value + (DimMLLA_H.Value / 18) + (DimMLLA_H.Value / 3.5) + (DimMLLA_H.Value / 21) + (DimMLLA_PM_E.Value - DimMLLA_A.Value - (DimMLLA_H.Value / 21) - (DimMLLA_H.Value / 2.5) - (DimMLLA_H.Value / 3.5) - ((DimMLLA_H.Value / 18) * 3)) + (DimMLLA_H.Value / 1.8 / 12) - (((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08))) / 12) * 2, -(DimMLLA_H.Value / 1.8) * 1.55, -(DimMLLA_PM_H.Value / 1.91))
                ' Y = π gives the half turn worked out in GetTransformationMatrix, and the negated
                ' angle input goes into the Z slot. The result is used as is, without trMatrix2,
                ' so this offset is taken in the symbol's own frame.
                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, System.Math.PI, -DimMLLA_PM_Ang.Value)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                ' The active matrix is reset to a new Matrix4X4 before every primitive. Placement
                ' then comes only from the Transform call that follows, not from whatever the
                ' previous part left on the helper.
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                ' The radius reduces to (H/1.5)/1.5/4 = H/9 (0.00762 by default). The length is
                ' D/1.06 (0.29234), the same value the guard checks.
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2 / 2, DimMLLA_PM_D.Value / 1.06)

                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Connector6") = geometry
            End If

            ' trMatrix2 is the main shared frame and has no rotation. Its translation is (D − A/2,
            ' 0, −(PM_H − H/1.8 − H/9 + H/12)), which is (−0.09271, 0, −0.098679) with the
            ' defaults. Every part built after this line has it multiplied on the left.
            translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-DimMLLA_A.Value / 2 + DimMLLA_PM_D.Value, 0, -(-(DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) + ((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) - ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 2))))) / 2) + DimMLLA_PM_H.Value))
            rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            trMatrix2 = GetTransformationMatrix(translationOrigin, rotationOrigin)

            If DimMLLA_PM_B.Value > 0 Then
                ' Body is a rectangle W wide in Y and H/1.8 tall in Z, swept along +X by B.
                ' Starting at X = −B/2 centres the sweep on the frame's X origin. Its Z centre is
                ' −H/3.6 − H/9, which is −0.02667 by default.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_PM_B.Value / 2), 0, -((DimMLLA_H.Value / 1.8) / 2) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                ' trMatrix2 goes on the left so the part's local placement is applied inside the
                ' shared frame. Reversing the factors would give a different result once either
                ' matrix has a rotation.
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim BodyShape As Collection(Of Ingr.SP3D.Common.Middle.Position)
                BodyShape = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                'Create the base geometry
                BodyShape.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimMLLA_W.Value / 2)), (-((DimMLLA_H.Value / 1.8) / 2)), False))
                BodyShape.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 2)), (-((DimMLLA_H.Value / 1.8) / 2)), False))
                BodyShape.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 2)), ((DimMLLA_H.Value / 1.8) / 2), False))
                BodyShape.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimMLLA_W.Value / 2)), ((DimMLLA_H.Value / 1.8) / 2), False))
                ' The fifth point repeats the first, so the line string closes into a rectangle in
                ' the YZ plane (X = 0 at every point).
                BodyShape.Add(New Ingr.SP3D.Common.Middle.Position(0, (-(DimMLLA_W.Value / 2)), (-((DimMLLA_H.Value / 1.8) / 2)), False))

                ' The profile is swept along (1, 0, 0) by B, so before Transform the solid spans X
                ' from 0 to B.
                geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(BodyShape), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_PM_B.Value, True)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Body") = geometry
            End If

            If DimMLLA_PM_B.Value > 0 Then
                ' Body2 shares Body's X start but sits at Z = −H/18 (−0.00381). Its profile is
                ' narrower than Body's: W/1.75 wide (±0.045139) and H/9 tall (±0.00381).
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_PM_B.Value / 2), 0, -(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) / 2))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim BodyShape2 As Collection(Of Ingr.SP3D.Common.Middle.Position)
                BodyShape2 = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                BodyShape2.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.75) / 2)), (-(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) / 2)), False))
                BodyShape2.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 1.75) / 2), (-(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) / 2)), False))
                BodyShape2.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 1.75) / 2), (((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) / 2), False))
                BodyShape2.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.75) / 2)), (((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) / 2), False))
                BodyShape2.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.75) / 2)), (-(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) / 2)), False))

                geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(BodyShape2), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_PM_B.Value, True)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Body2") = geometry
            End If

            If DimMLLA_H.Value / 18 > 0 Then
                ' Bolt and Bolt2 share the X offset A/2 − C − (A − B − 2·B/162)·1.7/2.1, which is
                ' 0.29591 − 0.062102 = 0.233808 with the defaults. They mirror each other at Y =
                ' ±W/1.6/2.8 (±0.035265), and both sit at Z = H/12.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 - DimMLLA_PM_C.Value - ((DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2.1 * 1.7), -(DimMLLA_W.Value / 1.6) / 2.8, DimMLLA_H.Value / 12)

                ' All eight bolts use −π/2 in the Y slot, which is the first angle read by
                ' GetTransformationMatrix.
                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim bolt1 As Ingr.SP3D.Common.Middle.Geometry3d
                ' Bolt cylinders have radius H/12 (0.005715) and length H/18 (0.00381), the value
                ' the guard tests.
                bolt1 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 6) / 2, DimMLLA_H.Value / 18)
                bolt1.Transform(trMatrix)
                SimplePhysical.Outputs("Bolt") = bolt1
            End If

            If DimMLLA_H.Value / 18 > 0 Then
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 - DimMLLA_PM_C.Value - ((DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2.1 * 1.7), DimMLLA_W.Value / 1.6 / 2.8, DimMLLA_H.Value / 12)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim bolt2 As Ingr.SP3D.Common.Middle.Geometry3d
                bolt2 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 6) / 2, DimMLLA_H.Value / 18)
                bolt2.Transform(trMatrix)
                SimplePhysical.Outputs("Bolt2") = bolt2
            End If


            If DimMLLA_H.Value / 18 > 0 Then
                ' Bolt3 and Bolt4 sit further toward −X. Their X is A/2 − C − 0.75·(A − B −
                ' 2·B/162) − 5·H/1.09, which is 0.29591 − 0.057536 − 0.314587 = −0.076213 with the
                ' defaults. Y and Z match Bolt and Bolt2.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 - DimMLLA_PM_C.Value - ((DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2 * 1.5) - (DimMLLA_H.Value * 5 / 1.09), -(DimMLLA_W.Value / 1.6) / 2.8, DimMLLA_H.Value / 12)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim bolt3 As Ingr.SP3D.Common.Middle.Geometry3d
                bolt3 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 6) / 2, DimMLLA_H.Value / 18)
                bolt3.Transform(trMatrix)
                SimplePhysical.Outputs("Bolt3") = bolt3
            End If

            If DimMLLA_H.Value / 18 > 0 Then
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 - DimMLLA_PM_C.Value - ((DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2 * 1.5) - (DimMLLA_H.Value * 5 / 1.09), DimMLLA_W.Value / 1.6 / 2.8, DimMLLA_H.Value / 12)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim bolt4 As Ingr.SP3D.Common.Middle.Geometry3d
                bolt4 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 6) / 2, DimMLLA_H.Value / 18)
                bolt4.Transform(trMatrix)
                SimplePhysical.Outputs("Bolt4") = bolt4
            End If


            If DimMLLA_H.Value / 18 > 0 Then
                ' Connector starts a row of pieces at X = A/2. Its Z, −(H/1.5)/1.5/2 − (H/1.5)/6,
                ' reduces to −H/4.5 − H/9 = −H/3 (−0.02286). Connector2 to Connector5 and all four
                ' Terminal parts use this same Z.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2, 0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 6)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                ' Radius H/9 (0.00762) and length H/18 (0.00381).
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2 / 2, DimMLLA_H.Value / 18)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Connector") = geometry
            End If

            If DimMLLA_H.Value / 3.5 > 0 Then
                ' Connector2's X is Connector's offset plus Connector's length H/18. It has radius
                ' H/4 (the H/2 sub-expression halved, 0.017145) and length H/3.5 (0.019594).
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 + (DimMLLA_H.Value / 18), 0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 6)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 2)))) / 2, DimMLLA_H.Value / 3.5)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Connector2") = geometry
            End If

            If DimMLLA_H.Value / 21 > 0 Then
                ' Connector3 is offset from A/2 by H/18 + H/3.5, the lengths of the two pieces
                ' before it. It has radius H/4.5 (0.01524) and length H/21 (0.003266).
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 + (DimMLLA_H.Value / 18) + (DimMLLA_H.Value / 3.5), 0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 6)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2, DimMLLA_H.Value / 21)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Connector3") = geometry
            End If

            ' Connector4 appears only when E exceeds A by more than H/21 + H/2.5 + H/3.5 + H/6,
            ' which is 0.061722 with the default H. With the defaults, E − A = 0.08128, so the
            ' length is 0.019558.
            If (DimMLLA_PM_E.Value - DimMLLA_A.Value - (DimMLLA_H.Value / 21) - (DimMLLA_H.Value / 2.5) - (DimMLLA_H.Value / 3.5) - ((DimMLLA_H.Value / 18) * 3)) > 0 Then
                ' The added H/4 + H/12 equals H/3, and H/3.5 + H/21 is also H/3. Connector4's
                ' offset therefore equals Connector3's offset plus Connector3's length.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 + (DimMLLA_H.Value / 18) + (DimMLLA_H.Value / 4) + (DimMLLA_H.Value / 12), 0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 6)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                ' Uses radius H/4, the same as Connector2.
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 2)))) / 2, (DimMLLA_PM_E.Value - DimMLLA_A.Value - (DimMLLA_H.Value / 21) - (DimMLLA_H.Value / 2.5) - (DimMLLA_H.Value / 3.5) - ((DimMLLA_H.Value / 18) * 3)))

                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Connector4") = geometry
            End If

            ' The torus offset from the trMatrix2 origin is E − A/1.9485 − H/2.5 − H/9. With the
            ' defaults that is 0.88646 − 0.413231 − 0.027432 − 0.00762 = 0.438177. Its Z is the
            ' shared −H/3.
            translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value / 2.5) - ((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 / 2 - (DimMLLA_A.Value / 1.9485) + DimMLLA_PM_E.Value, 0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 6)

            ' Only the X slot is nonzero, so only s3 and c3 depart from the identity case. The
            ' angle literal is used exactly as written.
            rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(2.443460952792061, 0, 0)
            trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

            trMatrix = trMatrix2 * trMatrix

            symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
            ' Major radius is H/1.8 (0.0381) and minor radius is H/9 (0.00762). Math.Round(180.0,
            ' 1) equals 180, so IIf passes its first literal as the last argument. This is the
            ' only part built without a guard.
            torus = symbolGeometryHelper.CreateCircularTorus(OccurrenceConnection, DimMLLA_H.Value / 1.8, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2 / 2, CDbl(IIf(System.Math.Round(180.0, 1) = 180, 3.1433379828417873, System.Math.PI)))
            torus.Transform(trMatrix)
            SimplePhysical.Outputs("Connector5") = torus

            If DimMLLA_H.Value * 1.8 > 0 Then
                ' Housing is swept by 1.8·H (0.123444), starting at X = A/2 − 1.8·H − (A − B −
                ' 2·B/162). That is 0.202432 with the defaults, so it reaches 0.325876. Its Z
                ' centre is −H/9 − H/1.5 = −0.05334.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value * 1.8) + DimMLLA_A.Value / 2 - (((DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2) * 2), 0, -(((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.5))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim BodyShape3 As Collection(Of Ingr.SP3D.Common.Middle.Position)
                BodyShape3 = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ''Create the base geometry
                BodyShape3.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.2) / 2)), (-(((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 1.5) / 2), False))
                ' The Housing profile is W/1.2 wide (±0.065828), and its Z half-height (H/3)/1.5/2
                ' reduces to H/9 (0.00762).
                BodyShape3.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 1.2) / 2), (-(((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 1.5) / 2), False))
                BodyShape3.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 1.2) / 2), (((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 1.5 / 2), False))
                BodyShape3.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.2) / 2)), (((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 1.5 / 2), False))
                BodyShape3.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.2) / 2)), (-(((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 1.5) / 2), False))

                geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(BodyShape3), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_H.Value * 1.8, True)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Housing") = geometry
            End If

            If DimMLLA_A.Value - DimMLLA_H.Value * 1.8 * 2.4 > 0 Then
                ' LED exists while A > 4.32·H (0.296266 by default) and is swept by A − 4.32·H
                ' (0.508914). It starts at X = −A/2 + (A − B − 2·B/162) = −0.325876, the negative
                ' of where Housing ends. Its Z centre is H/6 − H = −0.05715.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_A.Value / 2) + (((DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2) * 2), 0, ((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 2 - (DimMLLA_H.Value))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim BodyShape4 As Collection(Of Ingr.SP3D.Common.Middle.Position)
                BodyShape4 = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ''Create the base geometry
                BodyShape4.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.2) / 2)), (-(((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 2)), False))
                ' The LED profile is W/1.2 wide and H/3 tall (±0.01143), taller than Housing's
                ' H/4.5.
                BodyShape4.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 1.2) / 2), (-(((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 2)), False))
                BodyShape4.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 1.2) / 2), (((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 2), False))
                BodyShape4.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.2) / 2)), (((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 2), False))
                BodyShape4.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.2) / 2)), (-(((DimMLLA_H.Value - (DimMLLA_H.Value / 1.5))) / 2)), False))

                geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(BodyShape4), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_A.Value - DimMLLA_H.Value * 1.8 * 2.4, True)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("LED") = geometry
            End If

            If DimMLLA_H.Value * 5 > 0 Then
                ' Mount, Mount2 and Mount3 share the X start −5·H + B/2 − C (−0.089789 by default)
                ' and the sweep length 5·H (0.3429). Mount is a flat plate W/1.6 wide and H/12
                ' thick, centred at Z = H/24.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value * 5) + DimMLLA_PM_B.Value / 2 - DimMLLA_PM_C.Value, 0, (DimMLLA_H.Value / 12) / 2)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim BodyShape5 As Collection(Of Ingr.SP3D.Common.Middle.Position)
                BodyShape5 = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ''Create the base geometry
                BodyShape5.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.6) / 2)), (-((DimMLLA_H.Value / 12) / 2)), False))
                BodyShape5.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 1.6) / 2), (-((DimMLLA_H.Value / 12) / 2)), False))
                BodyShape5.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_W.Value / 1.6) / 2), ((DimMLLA_H.Value / 12) / 2), False))
                BodyShape5.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.6) / 2)), ((DimMLLA_H.Value / 12) / 2), False))
                BodyShape5.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_W.Value / 1.6) / 2)), (-((DimMLLA_H.Value / 12) / 2)), False))

                geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(BodyShape5), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_H.Value * 5, True)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Mount") = geometry
            End If

            If DimMLLA_H.Value * 5 > 0 Then
                ' Mount2's Y offset is H/24 + W/3.2 (0.052229): Mount's half width plus half of
                ' Mount2's own H/12 thickness. That puts it beside Mount's +Y edge.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value * 5) + DimMLLA_PM_B.Value / 2 - DimMLLA_PM_C.Value, (DimMLLA_H.Value / 12) / 2 + DimMLLA_W.Value / 1.6 / 2, 0)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim BodyShape6 As Collection(Of Ingr.SP3D.Common.Middle.Position)
                BodyShape6 = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ''Create the base geometry
                BodyShape6.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_H.Value / 12) / 2)), (-(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2)), False))
                ' Mount2's profile is H/12 wide in Y and H/9 + H/18 = H/6 tall in Z (±0.005715),
                ' centred on Z = 0.
                BodyShape6.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_H.Value / 12) / 2), (-(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2)), False))
                BodyShape6.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_H.Value / 12) / 2), (((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2), False))
                BodyShape6.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_H.Value / 12) / 2)), (((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2), False))
                BodyShape6.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_H.Value / 12) / 2)), (-(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2)), False))

                geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(BodyShape6), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_H.Value * 5, True)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Mount2") = geometry
            End If


            If DimMLLA_H.Value * 5 > 0 Then
                ' Mount3 mirrors Mount2 to Y = −0.052229 with the same profile and length.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_H.Value * 5) + DimMLLA_PM_B.Value / 2 - DimMLLA_PM_C.Value, -(DimMLLA_H.Value / 12) / 2 - DimMLLA_W.Value / 1.6 / 2, 0)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim BodyShape7 As Collection(Of Ingr.SP3D.Common.Middle.Position)
                BodyShape7 = New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ''Create the base geometry
                BodyShape7.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_H.Value / 12) / 2)), (-(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2)), False))
                BodyShape7.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_H.Value / 12) / 2), (-(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2)), False))
                BodyShape7.Add(New Ingr.SP3D.Common.Middle.Position(0, ((DimMLLA_H.Value / 12) / 2), (((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2), False))
                BodyShape7.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_H.Value / 12) / 2)), (((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2), False))
                BodyShape7.Add(New Ingr.SP3D.Common.Middle.Position(0, (-((DimMLLA_H.Value / 12) / 2)), (-(((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)) + (DimMLLA_H.Value / 18)) / 2)), False))

                geometry = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(BodyShape7), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimMLLA_H.Value * 5, True)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Mount3") = geometry
            End If

            If ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12) > 0 Then
                ' Terminal's guard, B/162 > 0, holds exactly when B > 0. Terminal sits at X = B/2
                ' and Z = −(H/1.5)/2 = −H/3, with radius H/3 (0.02286) and length B/162
                ' (0.004442).
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_PM_B.Value / 2, 0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 2))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 2, ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12))
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Terminal") = geometry
            End If


            If (DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2 > 0 Then
                ' Terminal2 and Terminal4 have length (A − B − 2·B/162)/2 (0.038357 by default)
                ' and radius H/4.5. A/2 minus that length equals B/2 + B/162, so each covers the
                ' distance between ±(B/2 + B/162) and ±A/2. Both are skipped when A ≤ B + 2·B/162.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2, 0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 6)

                ' Terminal2 sits at +A/2 and gets the half turn about Y, while Terminal4 at −A/2
                ' has no turn. The two are therefore laid out as mirror images of each other.
                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, System.Math.PI, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2, (DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Terminal2") = geometry
            End If

            If ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12) > 0 Then
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-DimMLLA_PM_B.Value / 2, 0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 2))

                ' Terminal3 mirrors Terminal to X = −B/2 and is turned by π about Y (diagonal −1,
                ' 1, −1, as worked out in GetTransformationMatrix).
                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, System.Math.PI, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 2, ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12))
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Terminal3") = geometry
            End If

            If (DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2 > 0 Then
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-DimMLLA_A.Value / 2, 0, -((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 6)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)

                trMatrix = trMatrix2 * trMatrix

                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2, (DimMLLA_A.Value - DimMLLA_PM_B.Value - ((DimMLLA_PM_B.Value - (DimMLLA_PM_B.Value / 1.08)) / 12 * 2)) / 2)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Terminal4") = geometry
            End If

            ' trMatrix3 translates by A/2 − D, which exactly cancels trMatrix2's X offset of D −
            ' A/2. Neither has a rotation, so trMatrix2 · trMatrix3 is the pure translation (0, 0,
            ' −0.098679) with the defaults.
            translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_A.Value / 2 - DimMLLA_PM_D.Value, 0, 0)

            rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            trMatrix3 = GetTransformationMatrix(translationOrigin, rotationOrigin)

            If DimMLLA_H.Value / 18 > 0 Then
                ' Bolt5 to Bolt8 form a square at ±(W/1.6 + H/6)/2.5 (±0.044069) on X or Y. They
                ' sit at Z = H/12 + PM_H/2.3 (0.066012), which is Pendant3's Z offset plus its
                ' length.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector((DimMLLA_W.Value / 1.6 + (DimMLLA_H.Value / 12 * 2)) / 2.5, 0, (DimMLLA_H.Value / 12) + (DimMLLA_PM_H.Value / 2.3))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                ' Composing trMatrix3 first and trMatrix2 last yields trMatrix2 · trMatrix3 ·
                ' local. Because the local matrix has a rotation, changing this order would move
                ' the bolt.
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim bolt5 As Ingr.SP3D.Common.Middle.Geometry3d
                bolt5 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 6) / 2, DimMLLA_H.Value / 18)
                bolt5.Transform(trMatrix)
                SimplePhysical.Outputs("Bolt5") = bolt5
            End If

            If DimMLLA_H.Value / 18 > 0 Then
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(-(DimMLLA_W.Value / 1.6 + (DimMLLA_H.Value / 12 * 2)) / 2.5, 0, (DimMLLA_H.Value / 12) + (DimMLLA_PM_H.Value / 2.3))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim bolt6 As Ingr.SP3D.Common.Middle.Geometry3d
                bolt6 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 6) / 2, DimMLLA_H.Value / 18)
                bolt6.Transform(trMatrix)
                SimplePhysical.Outputs("Bolt6") = bolt6
            End If

            If DimMLLA_H.Value / 18 > 0 Then
                ' Bolt7 and Bolt8 repeat the Bolt5/Bolt6 offsets on the Y axis instead of X.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, (DimMLLA_W.Value / 1.6 + (DimMLLA_H.Value / 12 * 2)) / 2.5, (DimMLLA_H.Value / 12) + (DimMLLA_PM_H.Value / 2.3))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim bolt7 As Ingr.SP3D.Common.Middle.Geometry3d
                bolt7 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 6) / 2, DimMLLA_H.Value / 18)
                bolt7.Transform(trMatrix)
                SimplePhysical.Outputs("Bolt7") = bolt7
            End If

            If DimMLLA_H.Value / 18 > 0 Then
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -(DimMLLA_W.Value / 1.6 + (DimMLLA_H.Value / 12 * 2)) / 2.5, (DimMLLA_H.Value / 12) + (DimMLLA_PM_H.Value / 2.3))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim bolt8 As Ingr.SP3D.Common.Middle.Geometry3d
                bolt8 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 6) / 2, DimMLLA_H.Value / 18)
                bolt8.Transform(trMatrix)
                SimplePhysical.Outputs("Bolt8") = bolt8
            End If

            If (DimMLLA_H.Value / 3.8) > 0 Then
                ' Pendant has X offset 0, and its Z, −H/1.8 − H/9 + H/12 + PM_H, equals +0.098679
                ' with the defaults. That is the negative of the combined trMatrix2 · trMatrix3 Z.
                ' Unlike the other pendant parts it uses +π/2 in the Y slot.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, -(DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) + ((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5))) - ((DimMLLA_H.Value / 1.8) + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 2))))) / 2) + DimMLLA_PM_H.Value)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim cylinder1 As Ingr.SP3D.Common.Middle.Geometry3d
                ' Pendant has radius H/5 (0.013716) and length H/3.8 (0.018047).
                cylinder1 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimMLLA_H.Value / 2.5 / 2, DimMLLA_H.Value / 3.8)
                cylinder1.Transform(trMatrix)
                SimplePhysical.Outputs("Pendant") = cylinder1
            End If

            If (DimMLLA_H.Value / 4.68) > 0 Then
                ' Pendant2 sits at Z = H/12 + PM_H/2.3, the sum of Pendant3's offset and length.
                ' It has radius H/4 (0.017145) and length H/4.68 (0.014654).
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, (DimMLLA_H.Value / 12) + (DimMLLA_PM_H.Value / 2.3))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim cylinder2 As Ingr.SP3D.Common.Middle.Geometry3d
                cylinder2 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 2) / 2, DimMLLA_H.Value / 4.68)
                cylinder2.Transform(trMatrix)
                SimplePhysical.Outputs("Pendant2") = cylinder2
            End If

            If DimMLLA_PM_H.Value / 2.3 > 0 Then
                ' Pendant3 starts at Z = H/12. It is guarded on its own length PM_H/2.3
                ' (0.060297), so it disappears when PM_H is zero even though Bolt5 to Bolt8 and
                ' the other pendant parts are still built.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimMLLA_H.Value / 12)

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim cylinder3 As Ingr.SP3D.Common.Middle.Geometry3d
                ' The radius (W/1.6 + H/6)/2 = 0.055087 is larger than the 0.044069 bolt offsets,
                ' so the four upper bolts fall within its radius.
                cylinder3 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_W.Value / 1.6 + (DimMLLA_H.Value / 12 * 2)) / 2, DimMLLA_PM_H.Value / 2.3)
                cylinder3.Transform(trMatrix)
                SimplePhysical.Outputs("Pendant3") = cylinder3
            End If

            ' trMatrix4 is a third nested frame used for Connector7 to Connector10. Its
            ' translation is ((W/1.6 + H/6)/3.3, H/3, 0), which is (0.033386, 0.02286, 0) with the
            ' defaults.
            translationOrigin = New Ingr.SP3D.Common.Middle.Vector((DimMLLA_W.Value / 1.6 + (DimMLLA_H.Value / 12 * 2)) / 3.3, (DimMLLA_H.Value / 3), 0)

            ' The angle goes into the Z slot, the second angle GetTransformationMatrix reads, so
            ' this frame adds a turn that the local offsets below inherit.
            rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0.33161255787892263)
            trMatrix4 = GetTransformationMatrix(translationOrigin, rotationOrigin)


            If DimMLLA_H.Value / 4 > 0 Then
                ' Connector7 to Connector10 share Z = H/2.629 (0.026086) and step along X.
                ' Connector7 starts at 0 (length H/4), Connector8 at H/4 (length H/4), Connector9
                ' at H/2 (length H/21) and Connector10 at H/2 + H/21 (length H/4). Each start is
                ' the previous start plus that piece's length.
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector((DimMLLA_H.Value / 4 * 2) + (DimMLLA_H.Value / 21), 0, (DimMLLA_H.Value / 2.629))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                ' Multiplying in the order trMatrix4, trMatrix3, trMatrix2 builds trMatrix2 ·
                ' trMatrix3 · trMatrix4 · local, so trMatrix4's turn acts inside the pendant
                ' frame.
                trMatrix = trMatrix4 * trMatrix
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 2)))) / 2), DimMLLA_H.Value / 4)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Connector10") = geometry
            End If

            If DimMLLA_H.Value / 4 > 0 Then
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, (DimMLLA_H.Value / 2.629))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix4 * trMatrix
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                ' Connector7 uses the thin radius H/9 (0.00762), while Connector8 and Connector10
                ' use H/4 and Connector9 uses H/4.5.
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2 / 2), DimMLLA_H.Value / 4)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Connector7") = geometry
            End If

            If DimMLLA_H.Value / 4 > 0 Then
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector((DimMLLA_H.Value / 4), 0, (DimMLLA_H.Value / 2.629))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix4 * trMatrix
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 2)))) / 2, DimMLLA_H.Value / 4)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Connector8") = geometry
            End If


            If DimMLLA_H.Value / 21 > 0 Then
                translationOrigin = New Ingr.SP3D.Common.Middle.Vector((DimMLLA_H.Value / 4 * 2), 0, (DimMLLA_H.Value / 2.629))

                rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                trMatrix = GetTransformationMatrix(translationOrigin, rotationOrigin)
                trMatrix = trMatrix4 * trMatrix
                trMatrix = trMatrix3 * trMatrix
                trMatrix = trMatrix2 * trMatrix
                symbolGeometryHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                geometry = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8 + ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.8) - ((DimMLLA_H.Value) - (DimMLLA_H.Value / 1.5)))) / 1.5 / 2), DimMLLA_H.Value / 21)
                geometry.Transform(trMatrix)
                SimplePhysical.Outputs("Connector9") = geometry
            End If
        Catch ex As Exception
            ' Throw with no argument rethrows the caught exception with its original stack, so any
            ' failure while building geometry reaches the caller unchanged.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the three assembly children in step with the inputs. For each output, nothing happens
    ''' if the user deleted it. If it has no object yet, one is created. Otherwise it is
    ''' re-evaluated only when its behavior is not under user control. The three blocks are
    ''' independent, so one output being deleted or user-controlled does not affect the others.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must run before any Create or Evaluate helper, because they read _equipment's part
            ' number and Matrix. DirectCast throws if Occurrence is not an Equipment.
            _equipment = DirectCast(Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If

                ' This reads Output after any creation above, so a newly made child gets its flag
                ' in the same pass. Only user-controlled children may be deleted on their own.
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

            ' Called last, after the datum and both ports are settled, and passed the same
            ' occurrence.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates cable port 1 with the catalog part number, index 1, the parent equipment and False.
    ''' It then places the port through EvaluateCablePort1, so a new port already has its location
    ''' and normal when EvaluateAssembly stores it.
    ''' </summary>
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim businessObject As Ingr.SP3D.Equipment.Middle.CablePort
        businessObject = New Ingr.SP3D.Equipment.Middle.CablePort(Me._equipment.Part.PartNumber, 1, _equipment, False)
        businessObject.PortConstraint.ReferenceGeometry = CablePort1.Output

        ' Evaluate occurrence to set port location and orientation.
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Places port 1 using the equipment's matrix times a turn of (0, π/2, 0) with zero
    ''' translation; index 2 of that turn is −1 and index 8 is 1. The normal is the combined
    ''' matrix's X axis. The equipment matrix is multiplied in on every call, so re-evaluation after
    ''' the equipment moves places the port again.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)


        Dim port As Ingr.SP3D.Equipment.Middle.CablePort = DirectCast(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)

        Dim translationOrigin As Ingr.SP3D.Common.Middle.Vector
        Dim rotationOrigin As Ingr.SP3D.Common.Middle.Vector
        Dim trMatrix2 As Ingr.SP3D.Common.Middle.Matrix4X4

        ' The placement type is a raw enum cast and is reassigned on every evaluation, not only at
        ' creation.
        port.PortConstraint.PortPlacementType = CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)

        translationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
        rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, System.Math.PI / 2, 0)
        trMatrix2 = GetTransformationMatrix(translationOrigin, rotationOrigin)

        Dim matrix As Ingr.SP3D.Common.Middle.Matrix4X4 = _equipment.Matrix * trMatrix2
        port.Location = matrix.Origin
        port.NormalVector = matrix.XAxis
    End Sub

    ''' <summary>
    ''' Same pattern as CreateCablePort1, with index 2 and EvaluateCablePort2 doing the placement.
    ''' </summary>
    Private Function CreateCablePort2() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim businessObject As Ingr.SP3D.Equipment.Middle.CablePort
        businessObject = New Ingr.SP3D.Equipment.Middle.CablePort(Me._equipment.Part.PartNumber, 2, _equipment, False)
        businessObject.PortConstraint.ReferenceGeometry = CablePort2.Output

        ' Evaluate occurrence to set port location and orientation.
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)


        Dim port As Ingr.SP3D.Equipment.Middle.CablePort = DirectCast(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)

        Dim translationOrigin As Ingr.SP3D.Common.Middle.Vector
        Dim rotationOrigin As Ingr.SP3D.Common.Middle.Vector
        Dim trMatrix2 As Ingr.SP3D.Common.Middle.Matrix4X4

        port.PortConstraint.PortPlacementType = CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)

        ' The bracketed term reduces to H/2, so port 2 is offset by (D − A, 0, −PM_H + H/4) in the
        ' equipment frame. With the defaults that is (−0.4953, 0, −0.121539).
        translationOrigin = New Ingr.SP3D.Common.Middle.Vector(DimMLLA_PM_D.Value - DimMLLA_A.Value, 0, -DimMLLA_PM_H.Value + (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 2))) / 2)
        rotationOrigin = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
        trMatrix2 = GetTransformationMatrix(translationOrigin, rotationOrigin)

        ' With no rotation in trMatrix2, the combined rotation block equals the equipment's, so
        ' port 2's normal is the equipment matrix's X axis.
        Dim matrix As Ingr.SP3D.Common.Middle.Matrix4X4 = _equipment.Matrix * trMatrix2
        port.Location = matrix.Origin
        port.NormalVector = matrix.XAxis
    End Sub

#Region "Datum Point 1 - Original GenericShape"
    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the origin, passing raw aspect and
    ''' axis-direction casts and False. It then positions the shape through EvaluateDatumPoint1
    ''' before returning it.
    ''' </summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim position As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)
        Dim datumShape As Ingr.SP3D.Equipment.Middle.GenericShape

        datumShape = CreateDatumShape("DatumPoint1", CType(256, Ingr.SP3D.Common.Middle.AspectID), CType(0, Ingr.SP3D.Equipment.Middle.Services.AxisDirection), position, False)

        ' Evaluate occurrence to set datum shape location and orientation.
        Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = datumShape
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Pins the datum shape to the parent's origin. EvaluateAssembly calls this again whenever the
    ''' datum is not user-controlled, so its relative position is reapplied each time.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim datumObj As Ingr.SP3D.Equipment.Middle.GenericShape = DirectCast(businessObject, Ingr.SP3D.Equipment.Middle.GenericShape)

        Dim relativePosition As Ingr.SP3D.Common.Middle.Position
        ' Define the child's position relative to parent.
        relativePosition = New Ingr.SP3D.Common.Middle.Position(0, 0, 0)
        SetChildPositonRelativeToParent(datumObj, relativePosition)
    End Sub
#End Region

#Region "Helper Function"
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function
#End Region

#Region "Custom Weight/CG interface implementation"
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

#Region "Delivery Port information from Class "
    ''' <summary>
    ''' Holds a flat copy of a PipePortDef's attributes, one field per property. The constructor
    ''' fills every field from the given definition.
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
        ''' Each field is read straight from pipePortDef. Long fields take its integer-valued
        ''' properties, and the NPD size and units are split into two fields.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are copied only when TerminationClass is 5 and are
            ' zero otherwise. FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are
            ' always copied.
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
