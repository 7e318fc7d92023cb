' Builds a parametric equipment symbol whose cylinders, extruded boxes and trapezoid prisms are
' sized from eleven dimension inputs, and adds six cable ports and a datum point that follow the
' same dimensions. ConstructOutputs places each solid by multiplying a group matrix with a piece
' matrix from GetTransformationMatrix, then stores the solid in the physical aspect under a fixed
' key; pieces whose computed length is not positive are skipped. EvaluateAssembly runs on the
' placed occurrence, caches it in _equipment and then creates or re-evaluates each port and the
' datum, so _equipment must be set before any port method runs. Ports 1–3 sit at the origins of
' the three control conduits drawn in ConstructOutputs, and ports 4–6 mirror them across z = 0, so
' moving a conduit without its port separates them. A nested PipingPort class copies a pipe port
' definition into plain fields.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' ConstructOutputs adds most physical outputs only when their length expression is positive, so
''' the set of stored outputs changes with the dimension values.
''' </summary>
<VariableOutputs()>
<SymbolVersion("1.0.0.0")>
<CacheOption(CType(4, CacheOptionType))>
Public Class EBMXB
  Inherits EquipmentAssemblyDefinition
  Implements ICustomWeightCG

  ''' <summary>
  ''' Set at the start of EvaluateAssembly and read by every CreateCablePortN and EvaluateCablePortN
  ''' method (Part.PartNumber when creating, Matrix when placing); it stays Nothing until
  ''' EvaluateAssembly has run.
  ''' </summary>
  Private _equipment As Equipment
#Region "Inputs"
  ''' <summary>
  ''' The catalog part takes input index 1, and the dimension inputs that follow are numbered 2 to
  ''' 12; all dimensions are read through their Value property in ConstructOutputs and the port
  ''' methods.
  ''' </summary>
  <InputCatalogPart(1)>
  Public InputCatalogPart As InputCatalogPart

  ''' <summary>
  ''' A sets the first clamp bolt length, the clamp box extrusions and profiles, the enclosure box 2
  ''' height, and the 0.275·A height used by the mount boxes and the switch parts.
  ''' </summary>
  <InputDouble(2, "DimA", "A", 0.561594)>
  Public DimA As InputDouble
  ''' <summary>
  ''' B sets the second clamp bolt length and the Y widths of most box profiles, usually as B·0.6,
  ''' B·0.8 or B·0.05.
  ''' </summary>
  <InputDouble(3, "DimB", "B", 0.405892)>
  Public DimB As InputDouble
  ''' <summary>
  ''' C appears mostly in the differences C − E (mount box width) and E − (C − E) (enclosure and
  ''' adaptor height).
  ''' </summary>
  <InputDouble(4, "DimC", "C", 0.458216)>
  Public DimC As InputDouble
  ''' <summary>
  ''' Diameter of control conduit 2 only; the code halves it to get the cylinder radius.
  ''' </summary>
  <InputDouble(5, "DimControlDia", "Control Conduit Diameter", 0.0254)>
  Public DimControlDia As InputDouble
  ''' <summary>
  ''' D scales all X offsets of the clamp boxes, enclosure boxes and adaptor prism, and the clamp
  ''' bolt radius D·0.0375.
  ''' </summary>
  <InputDouble(6, "DimD", "D", 0.326644)>
  Public DimD As InputDouble
  ''' <summary>
  ''' Diameter of control conduit 3 only; halved to give the cylinder radius.
  ''' </summary>
  <InputDouble(7, "DimDrainDia", "Breather/Drain Diameter", 0.0127)>
  Public DimDrainDia As InputDouble
  ''' <summary>
  ''' E is the conduit length and the Z spacing between the upper and lower port rows (ports sit at
  ''' ±E/2).
  ''' </summary>
  <InputDouble(8, "DimE", "E", 0.435102)>
  Public DimE As InputDouble
  ''' <summary>
  ''' F is the Y distance between the mount groups: two groups sit at y = 0 and two at y = −F.
  ''' </summary>
  <InputDouble(9, "DimF", "F", 0.1524)>
  Public DimF As InputDouble
  ''' <summary>
  ''' G is the diameter of control conduit 1 and also shifts the switch cylinder and switch prism
  ''' along X by G/2.
  ''' </summary>
  <InputDouble(10, "DimG", "G", 0.0508)>
  Public DimG As InputDouble
  ''' <summary>
  ''' J is the Y offset of conduits and ports 2, 3, 5 and 6 (+J for 2 and 5, −J for 3 and 6).
  ''' </summary>
  <InputDouble(11, "DimJ", "J", 0.079248)>
  Public DimJ As InputDouble
  ''' <summary>
  ''' K is the X depth of the conduits and ports; conduit 3 and ports 3 and 6 sit deeper, at −K −
  ''' K/3.
  ''' </summary>
  <InputDouble(12, "DimK", "K", 0.076454)>
  Public DimK As InputDouble
#End Region

#Region "Outputs"
  ''' <summary>
  ''' Datum shape output, created and kept at the parent origin by CreateDatumPoint1 and
  ''' EvaluateDatumPoint1.
  ''' </summary>
  <AssemblyOutput(1, "DatumPoint1")>
  <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
  Public DatumPoint1 As AssemblyOutput

  ''' <summary>
  ''' CablePort1 to CablePort6 are filled by the matching CreateCablePortN method, which passes the
  ''' same number as the port index to the CablePort constructor.
  ''' </summary>
  <AssemblyOutput(2, "CablePort1")>
  <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
  Public CablePort1 As AssemblyOutput

  <AssemblyOutput(3, "CablePort2")>
  <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
  Public CablePort2 As AssemblyOutput

  <AssemblyOutput(4, "CablePort3")>
  <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
  Public CablePort3 As AssemblyOutput

  <AssemblyOutput(5, "CablePort4")>
  <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
  Public CablePort4 As AssemblyOutput

  <AssemblyOutput(6, "CablePort5")>
  <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
  Public CablePort5 As AssemblyOutput

  <AssemblyOutput(7, "CablePort6")>
  <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
  Public CablePort6 As AssemblyOutput

#End Region

#Region "Aspect Definitions"
  ''' <summary>
  ''' Every solid made in ConstructOutputs goes into this aspect's Outputs under a string key, and
  ''' any code that reads those outputs must use the same strings.
  ''' </summary>
  <Aspect("Physical", "Physical Aspect", CType(1, AspectID))>
  Public SimplePhysical As AspectDefinition
#End Region

  ''' <summary>
  ''' Builds a 4×4 placement matrix from a translation and rotation angles in radians about X, Y and
  ''' Z. The angles become a unit quaternion (q0 scalar, q1–q3 vector), the quaternion is expanded
  ''' into the rotation block in indices 0–10, and the translation goes into 12–14. No return type
  ''' is declared, so the function returns Object: ConstructOutputs assigns the result directly to
  ''' Matrix4X4 variables, while the cable port methods convert it with CType before multiplying.
  ''' </summary>
  Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
    ' Half angles are used because a quaternion built from Euler angles takes the sine and cosine
    ' of each angle divided by two.
    Dim s2 As Double = Math.Sin(eulerAngles.Y / 2)
    Dim c2 As Double = Math.Cos(eulerAngles.Y / 2)
    Dim s3 As Double = Math.Sin(eulerAngles.Z / 2)
    Dim c3 As Double = Math.Cos(eulerAngles.Z / 2)
    Dim s1 As Double = Math.Sin(eulerAngles.X / 2)
    Dim c1 As Double = Math.Cos(eulerAngles.X / 2)
    ' Shared products are computed once and reused in q1 and q0; q2 and q3 spell out the same kind
    ' of terms inline.
    Dim c2_c3 As Double = c2 * c3
    Dim s2_s3 As Double = s2 * s3
    ' With all angles zero every sine is 0 and every cosine is 1, so q0 = 1 and q1 = q2 = q3 = 0,
    ' and the rotation block comes out as the identity; the placements in ConstructOutputs that
    ' use a zero angle rely on this.
    Dim q1 As Double = s1 * c2_c3 - c1 * s2_s3
    Dim q2 As Double = c1 * s2 * c3 + s1 * c2 * s3
    Dim q3 As Double = c1 * c2 * s3 - s1 * s2 * c3
    Dim q0 As Double = c1 * c2_c3 + s1 * s2_s3
    Dim result As New Matrix4X4()
    ' Example for angles (0, π/2, 0): s2 = c2 ≈ 0.7071 and the other sines are 0, so q0 = q2 ≈
    ' 0.7071 and q1 = q3 = 0; indices 0–2 become (0, 0, −1), 4–6 become (0, 1, 0) and 8–10 become
    ' (1, 0, 0). For (0, π, 0), q2 = 1 and q0 ≈ 0, so indices 0 and 10 are −1 and index 5 is 1.
    result.SetIndexValue(0, q0 * q0 + q1 * q1 - q2 * q2 - q3 * q3)
    result.SetIndexValue(1, 2 * q1 * q2 + 2 * q0 * q3)
    result.SetIndexValue(2, 2 * q1 * q3 - 2 * q0 * q2)
    ' Indices 3, 7 and 11 stay 0 and index 15 is 1, so the matrix is a plain rigid placement with
    ' the translation held only in 12–14.
    result.SetIndexValue(3, 0)
    result.SetIndexValue(4, 2 * q1 * q2 - 2 * q0 * q3)
    result.SetIndexValue(5, q0 * q0 - q1 * q1 + q2 * q2 - q3 * q3)
    result.SetIndexValue(6, 2 * q2 * q3 + 2 * q0 * q1)
    result.SetIndexValue(7, 0)
    result.SetIndexValue(8, 2 * q1 * q3 + 2 * q0 * q2)
    result.SetIndexValue(9, 2 * q2 * q3 - 2 * q0 * q1)
    result.SetIndexValue(10, q0 * q0 - q1 * q1 - q2 * q2 + q3 * q3)
    result.SetIndexValue(11, 0)
    ' The translation is written unrotated, so the origin passed in is the final position of the
    ' local origin before any group matrix is applied.
    result.SetIndexValue(12, translation.X)
    result.SetIndexValue(13, translation.Y)
    result.SetIndexValue(14, translation.Z)
    result.SetIndexValue(15, 1)
    Return result
  End Function


  ''' <summary>
  ''' Draws the physical aspect. Each block sets origin and angle, turns them into a piece matrix,
  ''' multiplies it with a group matrix (centralSphereMatrix, trControlMatrix, trSwitchMatrix or one
  ''' of the trCableportMatrix values), resets the helper's active matrix, builds a primitive in
  ''' local coordinates and then transforms the primitive into place. A guarded piece whose length
  ''' expression is zero or negative is skipped, so its output key is never written. The adaptor
  ''' prism and the switch prism have no guard.
  ''' </summary>
  Protected Overrides Sub ConstructOutputs()
    Try
      ' One helper is reused for every cylinder and trapezoid; its active matrix is reset before
      ' each primitive.
      Dim symbolHelper As New SymbolGeometryHelper()
      Dim trNozzleMatrix As New Matrix4X4()
      Dim centralSphereMatrix As New Matrix4X4()
      Dim trControlMatrix As New Matrix4X4()
      Dim trSwitchMatrix As New Matrix4X4()
      Dim trCableportMatrix1 As New Matrix4X4()
      Dim trCableportMatrix2 As New Matrix4X4()
      Dim trCableportMatrix3 As New Matrix4X4()
      Dim trCableportMatrix4 As New Matrix4X4()
      Dim trCableportMatrix5 As New Matrix4X4()
      ' origin and angle are reused by every block, so each block must assign both before calling
      ' GetTransformationMatrix, or it inherits the previous block's values.
      Dim origin As New Vector(0, 0, 0)
      Dim angle As New Vector(0, 0, 0)

      'Place Nozzle 1
      centralSphereMatrix = GetTransformationMatrix(origin, angle)

      'Cylinder: Clamp Bolt 1
      If DimA.Value > 0 Then
        ' The clamp bolt is offset by half of D in −X and half of A in +Z, then turned a quarter
        ' turn about Y.
        origin = New Vector(-DimD.Value * 0.5, 0, DimA.Value * 0.5)
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        ' centralSphereMatrix is the identity (zero origin and angles), so this product equals the
        ' piece matrix; the group matrix is the single place to move every piece of the group
        ' together.
        trNozzleMatrix = centralSphereMatrix * trNozzleMatrix
        ' The helper gets a fresh active matrix before each primitive, so placement comes only
        ' from the Transform call below and not from a matrix left by an earlier piece.
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        ' Radius D·0.15/2/2 = D·0.0375, length A; with the attribute values D = 0.326644 and A =
        ' 0.561594 this is about 0.01225 by 0.5616.
        Dim clampBolt1 As Geometry3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimD.Value * 0.15 / 2 / 2, DimA.Value)
        clampBolt1.Transform(trNozzleMatrix)
        ' Skipped when A ≤ 0, which leaves the ClampBolt1 key unset for that evaluation.
        SimplePhysical.Outputs("ClampBolt1") = clampBolt1
      End If

      'Cylinder: Clamp Bolt 2
      If DimB.Value > 0 Then
        ' Second bolt: same radius, length B, offset B/2 in +Y and turned −π/2 about Z instead of
        ' about Y, so it crosses the first bolt at right angles.
        origin = New Vector(-DimD.Value / 2, DimB.Value / 2, 0)
        angle = New Vector(0, 0, -Math.PI / 2)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = centralSphereMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim clampBolt2 As Geometry3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimD.Value * 0.15 / 2 / 2, DimB.Value)
        clampBolt2.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("ClampBolt2") = clampBolt2
      End If

      'Projection: Clam Box 1
      If ((DimA.Value * 0.9 - DimE.Value)) / 2 + DimA.Value * 0.025 > 0 Then
        ' The guard and the extrusion length use the same expression (0.9A − E)/2 + 0.025A; with A
        ' = 0.561594 and E = 0.435102 it is about 0.0492. The origin z = A/2 − 0.025A = 0.475A,
        ' and 0.475A minus this length equals E/2 exactly, so the box spans z from E/2 to 0.475A.
        origin = New Vector(-DimD.Value * 0.525, 0, DimA.Value / 2 - DimA.Value * 0.025)
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = centralSphereMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        ' The profile lies in the local YZ plane at x = 0: a B·0.6 by D·0.25 rectangle centred on
        ' the origin. The fifth point repeats the first so the line string closes.
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        ' The profile is extruded along local +X by the guarded length; the matrix then turns that
        ' direction by the quarter turn about Y.
        Dim clamBox1 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025, True)
        clamBox1.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("ClampBox1") = clamBox1
      End If

      'Projection: Clam Box 2
      If ((DimA.Value * 0.9 - DimE.Value)) / 2 + DimA.Value * 0.025 > 0 Then
        ' Mirror of clamp box 1 across z = 0: the origin z is negated and the angle becomes −π/2,
        ' and the profile and length are unchanged.
        origin = New Vector(-DimD.Value * 0.525, 0, -DimA.Value / 2 + DimA.Value * 0.025)
        angle = New Vector(0, -Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = centralSphereMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim clamBox2 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025, True)
        clamBox2.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("ClampBox2") = clamBox2
      End If

      'Projection: Clam Box 3
      If ((DimA.Value * 0.9 - DimE.Value)) / 2 + DimA.Value * 0.03 > 0 Then
        ' Clamp boxes 3 and 4 sit on the ±Y sides at y = ∓(B/2 − 0.025B) and are turned ±π/2 about
        ' Z. Their length uses 0.03A instead of 0.025A, about 0.0520 with the attribute values.
        origin = New Vector(-DimD.Value * 0.525, -DimB.Value / 2 + DimB.Value * 0.025, 0)
        angle = New Vector(0, 0, Math.PI / 2)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = centralSphereMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        ' This profile is D·0.25 wide in local Y and A·0.4 tall in local Z, which is the
        ' orientation the Z rotation needs for the side boxes.
        lineString3dPoints1.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim clamBox3 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03, True)
        clamBox3.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("ClampBox3") = clamBox3
      End If

      'Projection: Clam Box 4
      If ((DimA.Value * 0.9 - DimE.Value)) / 2 + DimA.Value * 0.03 > 0 Then
        ' Mirror of clamp box 3 across y = 0; the guard and length match clamp box 3.
        origin = New Vector(-DimD.Value * 0.525, DimB.Value / 2 - DimB.Value * 0.025, 0)
        angle = New Vector(0, 0, -Math.PI / 2)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = centralSphereMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim clamBox4 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03, True)
        clamBox4.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("ClampBox4") = clamBox4
      End If

      'Place Nozzle 9
      origin = New Vector(0, 0, 0)
      ' Zero origin and angles give the identity, so the conduits are placed only by their own
      ' piece matrices.
      angle = New Vector(0, 0, 0)
      trControlMatrix = GetTransformationMatrix(origin, angle)

      'Cylinder: Control Conduit 1
      If DimE.Value > 0 Then
        ' All three conduits share the guard E > 0 and the length E. This origin (−K, 0, E/2) is
        ' the same point and angle used by EvaluateCablePort1, so the port sits on this conduit's
        ' axis point.
        origin = New Vector(-DimK.Value, 0, DimE.Value / 2)
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trControlMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        ' Radius is G/2, unlike conduits 2 and 3, which use DimControlDia and DimDrainDia.
        Dim controlConduit1 As Geometry3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimG.Value / 2, DimE.Value)
        controlConduit1.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("ControlConduit1") = controlConduit1
      End If

      'Cylinder: Control Conduit 2
      If DimE.Value > 0 Then
        ' Origin matches EvaluateCablePort2: (−K, J, E/2).
        origin = New Vector(-DimK.Value, DimJ.Value, DimE.Value / 2)
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trControlMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim controlConduit2 As Geometry3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimControlDia.Value / 2, DimE.Value)
        controlConduit2.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("ControlConduit2") = controlConduit2
      End If

      'Cylinder: Control Conduit 3
      If DimE.Value > 0 Then
        ' Origin matches EvaluateCablePort3: X is −K − K/3, about −0.1019 with K = 0.076454, and Y
        ' is −J.
        origin = New Vector(-DimK.Value - DimK.Value / 3, -DimJ.Value, DimE.Value / 2)
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trControlMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim controlConduit3 As Geometry3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimDrainDia.Value / 2, DimE.Value)
        controlConduit3.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("ControlConduit3") = controlConduit3
      End If

      'Place Nozzle 8
      origin = New Vector(0, 0, 0)
      ' Identity group matrix for the enclosure boxes, the adaptor prism and nothing else.
      angle = New Vector(0, 0, 0)
      trSwitchMatrix = GetTransformationMatrix(origin, angle)

      'Cylinder: Enclosure Box 1
      If DimD.Value * 0.4 > 0 Then
        ' The guard D·0.4 > 0 is simply D > 0. The half-turn about Y puts −1 in indices 0 and 10,
        ' so the local +X extrusion points toward −X. Box 1 starts at −0.05D and runs 0.4D, box 2
        ' starts at −0.45D and runs 0.15D, box 3 starts at −0.6D and runs 0.2D, and the adaptor
        ' prism starts at −0.8D, so the four pieces follow one another end to end.
        origin = New Vector(-DimD.Value * 0.05, 0, 0)
        angle = New Vector(0, Math.PI, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trSwitchMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        ' The profile half-height (E − (C − E))/2 = (2E − C)/2; with E = 0.435102 and C = 0.458216
        ' it is about 0.2060. The half-width is B·0.3.
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim enclosureBox1 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimD.Value * 0.4, True)
        enclosureBox1.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("EnclosureBox1") = enclosureBox1
      End If

      'Cylinder: Enclosure Box 2
      If DimD.Value * 0.15 > 0 Then
        ' The middle enclosure section uses a larger B·0.8 by A·0.9 profile with length 0.15D,
        ' which makes it wider than the sections on either side.
        origin = New Vector(-DimD.Value * 0.45, 0, 0)
        angle = New Vector(0, Math.PI, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trSwitchMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.8 / 2, -DimA.Value * 0.9 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.8 / 2, -DimA.Value * 0.9 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.8 / 2, DimA.Value * 0.9 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.8 / 2, DimA.Value * 0.9 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.8 / 2, -DimA.Value * 0.9 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim enclosureBox2 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimD.Value * 0.15, True)
        enclosureBox2.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("EnclosureBox2") = enclosureBox2
      End If

      'Cylinder: Enclosure Box 3
      If DimD.Value * 0.2 > 0 Then
        ' Same profile as enclosure box 1, extruded 0.2D from −0.6D.
        origin = New Vector(-DimD.Value * 0.6, 0, 0)
        angle = New Vector(0, Math.PI, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trSwitchMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim enclosureBox3 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimD.Value * 0.2, True)
        enclosureBox3.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("EnclosureBox3") = enclosureBox3
      End If

      'Projection: Enclosure Box 4
      If DimA.Value * 0.1 > 0 Then
        ' X = −0.075D − 0.45D = −0.525D, the same depth as the clamp boxes, and Y = 0.4125B sits
        ' just outside the B·0.8 profile of enclosure box 2. The Z term (A/2 − 0.025A) − ((0.9A −
        ' E)/2 + 0.025A) simplifies to E/2 exactly, the plane where clamp box 1 ends.
        origin = New Vector(-DimD.Value * 0.15 / 2 - DimD.Value * 0.45, DimB.Value * 0.025 / 2 + DimB.Value * 0.8 / 2, ((DimA.Value / 2) - DimA.Value * 0.025) - (((DimA.Value * 0.9 - DimE.Value)) / 2 + DimA.Value * 0.025))
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trSwitchMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        ' A thin profile: B·0.025 across in local Y and D·0.15 in local Z, extruded A·0.1.
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim enclosureBox4 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimA.Value * 0.1, True)
        enclosureBox4.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("EnclosureBox4") = enclosureBox4
      End If

      'Projection: Enclosure Box 5
      If DimA.Value * 0.1 > 0 Then
        ' Mirror of enclosure box 4 across z = 0: the Z term −A/2 + 0.025A + (0.9A − E)/2 + 0.025A
        ' simplifies to −E/2, and the angle is negated.
        origin = New Vector(-DimD.Value * 0.15 / 2 - DimD.Value * 0.45, DimB.Value * 0.025 / 2 + DimB.Value * 0.8 / 2, -DimA.Value / 2 + DimA.Value * 0.025 + (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025)
        angle = New Vector(0, -Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trSwitchMatrix * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
        lineString3dPoints1.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
        lineString3dPoints1.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim enclosureBox5 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimA.Value * 0.1, True)
        enclosureBox5.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("EnclosureBox5") = enclosureBox5
      End If

      'CrossSection: Adaptor Prism 1
      Dim zeroAngle As Boolean = True
      ' The adaptor prism is drawn on every evaluation, unlike the guarded boxes; it starts at
      ' −0.8D where enclosure box 3 ends and uses the same half-turn about Y.
      origin = New Vector(-DimD.Value * 0.8, 0, 0)
      angle = New Vector(0, Math.PI, 0)
      trNozzleMatrix = GetTransformationMatrix(origin, angle)
      trNozzleMatrix = trSwitchMatrix * trNozzleMatrix
      symbolHelper.SetActiveMatrix(New Matrix4X4())
      ' The sizes passed are B·0.6 and 2E − C (the enclosure box profile), then B·0.5 and 0.95·(2E
      ' − C), and D·0.05 as the last length.
      Dim adaptorPrism1 As Geometry3d = symbolHelper.CreateTrapezoid(OccurrenceConnection, DimB.Value * 0.6, DimE.Value - (DimC.Value - DimE.Value), DimB.Value * 0.5, (DimE.Value - (DimC.Value - DimE.Value)) * 0.95, DimD.Value * 0.05, True)
      ' The extra matrix has exactly one 1 in each row and column of its rotation block and no
      ' translation, so it only reorders the trapezoid's axes before the placement matrix applies.
      ' It is stored under the key TruncatedRectangularPrism1.
      adaptorPrism1.Transform(trNozzleMatrix * New Matrix4X4({0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
      SimplePhysical.Outputs("TruncatedRectangularPrism1") = adaptorPrism1

      'Projection: Mount1 Box1
      origin = New Vector(-DimD.Value * 0.025, 0, 0)
      ' The four mount groups are translated to the corners of an F by E rectangle in the YZ
      ' plane: (−0.025D, 0, 0), (−0.025D, −F, 0), (−0.025D, −F, −E) and (−0.025D, 0, −E). The
      ' piece origins inside each group are relative to its corner.
      angle = New Vector(0, 0, 0)
      trCableportMatrix2 = GetTransformationMatrix(origin, angle)
      ' L = C/2 − 0.275A; with C = 0.458216 and A = 0.561594, L ≈ 0.0747. Boxes 1 and 2 of every
      ' mount group share this guard and length.
      If ((DimC.Value / 2 - DimA.Value * 0.275)) > 0 Then
        ' Box 1 sits at F/2 − (C − E) and box 2 at F/2 + (C − E); with F = 0.1524 and C − E =
        ' 0.023114 these are about 0.0531 and 0.0993. Each profile is C − E wide, so box 1 spans
        ' about 0.0415 to 0.0646 and box 2 about 0.0878 to 0.1109.
        origin = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2)
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix2 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        ' Origin z C/2 minus the length L equals 0.275A, the same height used by the switch
        ' cylinder and switch prism.
        Dim mount1Box1 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)
        mount1Box1.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount1Box1") = mount1Box1
      End If

      'Projection: Mount1 Box2
      If ((DimC.Value / 2 - DimA.Value * 0.275)) > 0 Then
        origin = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2)
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix2 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount1Box2 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)
        mount1Box2.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount1Box2") = mount1Box2
      End If

      'Projection: Mount1 Box3
      If ((DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value))) > 0 Then
        ' Box 3 is centred at F/2 with half-width 1.5·(C − E), so it spans about 0.0415 to 0.1109,
        ' covering exactly from the outer edge of box 1 to the outer edge of box 2. Its origin is
        ' lowered by C − E and its length shortened by C − E (about 0.0516), so origin minus
        ' length is again 0.275A.
        origin = New Vector(0, DimF.Value / 2, DimC.Value / 2 - (DimC.Value - DimE.Value))
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix2 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount1Box3 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
        mount1Box3.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount1Box3") = mount1Box3
      End If

      'Place Nozzle 6
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
      ' Second mount group, shifted by −F in Y; its three boxes repeat the first group's local
      ' geometry.
      angle = New Vector(0, 0, 0)
      trCableportMatrix3 = GetTransformationMatrix(origin, angle)

      'Projection: Mount2 Box1
      If ((DimC.Value / 2 - DimA.Value * 0.275)) > 0 Then
        origin = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2)
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix3 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount2Box1 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)
        mount2Box1.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount2Box1") = mount2Box1
      End If

      'Projection: Mount2 Box2
      If ((DimC.Value / 2 - DimA.Value * 0.275)) > 0 Then
        origin = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2)
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix3 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount2Box2 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)
        mount2Box2.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount2Box2") = mount2Box2
      End If

      'Projection: Mount2 Box3
      If ((DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value))) > 0 Then
        origin = New Vector(0, DimF.Value / 2, DimC.Value / 2 - (DimC.Value - DimE.Value))
        angle = New Vector(0, Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix3 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount2Box3 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
        mount2Box3.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount2Box3") = mount2Box3
      End If

      'Place Nozzle 4
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
      ' Third mount group, at (−0.025D, −F, −E). Its boxes turn −π/2 about Y instead of +π/2, and
      ' boxes 1/2 and box 3 swap their Z origins, so the group mirrors the upper groups.
      angle = New Vector(0, 0, 0)
      trCableportMatrix4 = GetTransformationMatrix(origin, angle)

      'Projection: Mount3 Box1
      If ((DimC.Value / 2 - DimA.Value * 0.275)) > 0 Then
        ' Origin z C/2 − (C − E) plus L gives E − 0.275A, which the group offset of −E turns into
        ' −0.275A, the mirror of the upper groups' 0.275A.
        origin = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
        angle = New Vector(0, -Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix4 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount3Box1 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)
        mount3Box1.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount3Box1") = mount3Box1
      End If

      'Projection: Mount3 Box2
      If ((DimC.Value / 2 - DimA.Value * 0.275)) > 0 Then
        origin = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
        angle = New Vector(0, -Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix4 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount3Box2 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)
        mount3Box2.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount3Box2") = mount3Box2
      End If

      'Projection: Mount3 Box3
      If ((DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value))) > 0 Then
        ' For box 3, C/2 plus its shortened length L − (C − E) also gives E − 0.275A, so all three
        ' boxes of the group share that end plane.
        origin = New Vector(0, DimF.Value / 2, DimC.Value / 2)
        angle = New Vector(0, -Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix4 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount3Box3 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
        mount3Box3.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount3Box3") = mount3Box3
      End If

      'Place Nozzle 5
      origin = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
      ' Fourth mount group, at (−0.025D, 0, −E); its local geometry is identical to the third
      ' group's.
      angle = New Vector(0, 0, 0)
      trCableportMatrix5 = GetTransformationMatrix(origin, angle)

      'Projection: Mount4 Box1
      If ((DimC.Value / 2 - DimA.Value * 0.275)) > 0 Then
        origin = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
        angle = New Vector(0, -Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix5 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount4Box1 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)
        mount4Box1.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount4Box1") = mount4Box1
      End If

      'Projection: Mount4 Box2
      If ((DimC.Value / 2 - DimA.Value * 0.275)) > 0 Then
        origin = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
        angle = New Vector(0, -Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix5 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount4Box2 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)
        mount4Box2.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount4Box2") = mount4Box2
      End If

      'Projection: Mount4 Box3
      If ((DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value))) > 0 Then
        origin = New Vector(0, DimF.Value / 2, DimC.Value / 2)
        angle = New Vector(0, -Math.PI / 2, 0)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix5 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim lineString3dPoints1 As New Collection(Of Position)
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
        lineString3dPoints1.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -DimD.Value * 0.05 / 2, False))
        Dim lineString1 As New LineString3d(lineString3dPoints1)
        Dim mount4Box3 As Geometry3d = New Projection3d(lineString1, New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)
        mount4Box3.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("Mount4Box3") = mount4Box3
      End If

      'Place Nozzle 7
      origin = New Vector(0, 0, 0)
      ' Identity group for the switch parts.
      angle = New Vector(0, 0, 0)
      trCableportMatrix1 = GetTransformationMatrix(origin, angle)

      'Cylinder: Switch Cylinder 1
      If DimB.Value / 2 - DimB.Value * 0.6 / 2 > 0 Then
        ' Guard B/2 − 0.3B = 0.2B (about 0.0812 with B = 0.405892). The cylinder starts at y =
        ' −B/2 and z = 0.275A, with radius D·0.0375 like the clamp bolts; X is −K − G/2 −
        ' D·0.0375.
        origin = New Vector(-DimK.Value - DimG.Value / 2 - DimD.Value * 0.15 / 4, -DimB.Value / 2, DimA.Value * 0.275)
        angle = New Vector(0, 0, Math.PI / 2)
        trNozzleMatrix = GetTransformationMatrix(origin, angle)
        trNozzleMatrix = trCableportMatrix1 * trNozzleMatrix
        symbolHelper.SetActiveMatrix(New Matrix4X4())

        Dim switchConduit1 As Geometry3d = symbolHelper.CreateCylinder(OccurrenceConnection, DimD.Value * 0.15 / 2 / 2, DimB.Value / 2 - DimB.Value * 0.6 / 2)
        switchConduit1.Transform(trNozzleMatrix)
        SimplePhysical.Outputs("SwitchCylinder1") = switchConduit1
      End If

      'Cylinder: Switch Prism 1
      Dim zero As Boolean = True
      ' Drawn on every evaluation. Same X and Z as the switch cylinder; Y moves inward from −B/2
      ' by (B − 0.9B)/4 = 0.025B.
      origin = New Vector(-DimK.Value - DimG.Value / 2 - DimD.Value * 0.15 / 4, -DimB.Value / 2 + (DimB.Value - DimB.Value * 0.9) / 4, DimA.Value * 0.275)
      angle = New Vector(0, Math.PI, 0)
      trNozzleMatrix = GetTransformationMatrix(origin, angle)
      trNozzleMatrix = trCableportMatrix1 * trNozzleMatrix
      symbolHelper.SetActiveMatrix(New Matrix4X4())

      ' The last size, D − K − G/2 − 0.0375D, is the distance from the switch X position to −D;
      ' with the attribute values it is about 0.2125, but the code does not check its sign.
      Dim switchPrism1 As Geometry3d = symbolHelper.CreateTrapezoid(OccurrenceConnection, (DimB.Value - DimB.Value * 0.9) / 2, DimD.Value * 0.15 / 2, (DimB.Value - DimB.Value * 0.9) / 2, DimD.Value * 0.15, DimD.Value - DimK.Value - DimG.Value / 2 - DimD.Value * 0.15 / 4, True)
      ' Uses the same axis-reordering matrix as the adaptor prism before the placement matrix.
      switchPrism1.Transform(trNozzleMatrix * New Matrix4X4({0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
      SimplePhysical.Outputs("SwitchPrism1") = switchPrism1

      'Set 1 matrix for cableports
      origin = New Vector(0, 0, 0)
      ' These assignments recompute every group matrix with the values already used above:
      ' identity for the central, control, switch and first cable port groups, and the four corner
      ' translations for the mount groups.
      angle = New Vector(0, 0, 0)
      centralSphereMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trControlMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trSwitchMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix2 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix3 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix4 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix5 = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix1 = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      centralSphereMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trControlMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trSwitchMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix2 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix3 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix4 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix5 = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix1 = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      centralSphereMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trControlMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trSwitchMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix2 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix3 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix4 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix5 = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix1 = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      centralSphereMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trControlMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trSwitchMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix2 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix3 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix4 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix5 = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix1 = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      centralSphereMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trControlMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trSwitchMatrix = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix2 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix3 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix4 = GetTransformationMatrix(origin, angle)
      origin = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
      angle = New Vector(0, 0, 0)
      trCableportMatrix5 = GetTransformationMatrix(origin, angle)
      origin = New Vector(0, 0, 0)
      angle = New Vector(0, 0, 0)
      trCableportMatrix1 = GetTransformationMatrix(origin, angle)

    Catch ex As Exception
      ' A bare Throw rethrows the caught exception with its original stack trace, so callers see
      ' the geometry failure unchanged.
      Throw
    End Try
  End Sub

  ''' <summary>
  ''' Keeps the seven assembly outputs in step with the inputs. Each output follows the same rule:
  ''' one the user deleted is left alone; a missing one is created (its Create method also evaluates
  ''' it); an existing one is re-evaluated only while the user has not taken control of its
  ''' behavior. CanDeleteIndependently then follows that user-control state. The weight and CG call
  ''' comes after all outputs.
  ''' </summary>
  Public Overrides Sub EvaluateAssembly()
    Try
      ' Must run before any port is created or evaluated, because those methods read _equipment;
      ' DirectCast throws InvalidCastException if the occurrence is not Equipment.
      _equipment = DirectCast(Occurrence, Equipment)

      ' A user-deleted datum is never recreated; the same guard protects each cable port below.
      If Not DatumPoint1.HasBeenDeletedByUser Then
        If DatumPoint1.Output Is Nothing Then
          ' A new output receives its placement inside CreateDatumPoint1, so no separate evaluate
          ' call is needed in this branch.
          DatumPoint1.Output = CreateDatumPoint1()
        ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
          ' Recomputing only when the user does not control the behavior keeps user edits from
          ' being overwritten on every evaluation.
          EvaluateDatumPoint1(DatumPoint1.Output)
        End If
        ' Independent deletion is allowed exactly when the user controls the output's behavior.
        DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
      End If
      If Not CablePort1.HasBeenDeletedByUser Then
        If CablePort1.Output Is Nothing Then
          ' CablePort1.Output is still Nothing while CreateCablePort1 runs and is assigned only
          ' after it returns.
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

      ' Passes the occurrence itself, not _equipment; both refer to the same object after the cast
      ' above.
      EvaluateWeightCG(Occurrence)

    Catch ex As Exception
      Throw
    End Try

  End Sub

  ''' <summary>
  ''' Creates port index 1 for the equipment's part number and places it at once through
  ''' EvaluateCablePort1, so a new port never keeps its default location.
  ''' </summary>
  Private Function CreateCablePort1() As BusinessObject
    Dim cp1 As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
    cp1.PortConstraint.ReferenceGeometry = CablePort1.Output
    ' The port is returned as a BusinessObject because AssemblyOutput.Output and the Evaluate
    ' methods take that type; EvaluateCablePort1 casts it back.
    Dim bo As BusinessObject = cp1
    EvaluateCablePort1(bo)
    Return bo
  End Function

  ''' <summary>
  ''' Places port 1 at local (−K, 0, E/2) with a quarter turn about Y, the same placement as control
  ''' conduit 1. Because it runs on every evaluation that the user does not control, the port
  ''' follows changes to K, E and the equipment position.
  ''' </summary>
  Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
    Dim cp As CablePort = DirectCast(businessObject, CablePort)
    ' The placement type is set on every evaluation, not only at creation.
    cp.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
    'Place Nozzle 4
    Dim origin As New Vector(-DimK.Value, 0, DimE.Value / 2)
    ' For this angle GetTransformationMatrix puts (0, 0, −1) in indices 0–2; that local axis is
    ' carried through the equipment matrix and becomes the port normal below.
    Dim angle As New Vector(0, Math.PI / 2, 0)
    ' The equipment matrix converts the local placement into model coordinates; CType is needed
    ' because GetTransformationMatrix returns Object.
    Dim trMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, angle), Matrix4X4)
    ' The location is the combined matrix origin; with an identity equipment matrix and K =
    ' 0.076454, E = 0.435102 it is (−0.0765, 0, 0.2176).
    cp.Location = trMatrix.Origin
    cp.NormalVector = trMatrix.XAxis
  End Sub

  ''' <summary>
  ''' Creates port index 2 and places it immediately, as CreateCablePort1 does for port 1.
  ''' </summary>
  Private Function CreateCablePort2() As BusinessObject
    Dim cp2 As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
    cp2.PortConstraint.ReferenceGeometry = CablePort2.Output
    Dim bo As BusinessObject = cp2
    EvaluateCablePort2(bo)
    Return bo
  End Function

  ''' <summary>
  ''' Places port 2 at local (−K, J, E/2), the origin of control conduit 2.
  ''' </summary>
  Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
    Dim cp As CablePort = DirectCast(businessObject, CablePort)
    cp.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
    'Place Nozzle 4
    Dim origin As New Vector(-DimK.Value, DimJ.Value, DimE.Value / 2)
    ' Same quarter turn about Y as every other cable port, so all six normals are parallel before
    ' the equipment matrix applies.
    Dim angle As New Vector(0, Math.PI / 2, 0)
    Dim trMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, angle), Matrix4X4)
    cp.Location = trMatrix.Origin
    cp.NormalVector = trMatrix.XAxis
  End Sub

  ''' <summary>
  ''' Creates port index 3 and places it immediately.
  ''' </summary>
  Private Function CreateCablePort3() As BusinessObject
    Dim cp3 As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
    cp3.PortConstraint.ReferenceGeometry = CablePort3.Output
    Dim bo As BusinessObject = cp3
    EvaluateCablePort3(bo)
    Return bo
  End Function

  ''' <summary>
  ''' Places port 3 at local (−K − K/3, −J, E/2), the origin of control conduit 3.
  ''' </summary>
  Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
    Dim cp As CablePort = DirectCast(businessObject, CablePort)
    cp.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
    'Place Nozzle 11
    Dim origin As New Vector(-DimK.Value - DimK.Value / 3, -DimJ.Value, DimE.Value / 2)
    ' Same angle as the other ports; only the origin differs.
    Dim angle As New Vector(0, Math.PI / 2, 0)
    Dim trMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, angle), Matrix4X4)
    cp.Location = trMatrix.Origin
    cp.NormalVector = trMatrix.XAxis
  End Sub

  ''' <summary>
  ''' Creates port index 4 and places it immediately.
  ''' </summary>
  Private Function CreateCablePort4() As BusinessObject
    Dim cp4 As CablePort = New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
    cp4.PortConstraint.ReferenceGeometry = CablePort4.Output
    Dim bo As BusinessObject = cp4
    EvaluateCablePort4(bo)
    Return bo
  End Function

  ''' <summary>
  ''' Port 4 mirrors port 1 across z = 0: local (−K, 0, −E/2). No conduit is drawn at this position.
  ''' </summary>
  Private Sub EvaluateCablePort4(ByVal businessObject As BusinessObject)
    Dim cp As CablePort = DirectCast(businessObject, CablePort)
    cp.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
    'Place Nozzle 12
    Dim origin As New Vector(-DimK.Value, 0, -DimE.Value / 2)
    ' With E = 0.435102, ports 1 and 4 are about 0.4351 apart along local Z.
    Dim angle As New Vector(0, Math.PI / 2, 0)
    Dim trMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, angle), Matrix4X4)
    cp.Location = trMatrix.Origin
    cp.NormalVector = trMatrix.XAxis
  End Sub

  ''' <summary>
  ''' Creates port index 5 and places it immediately.
  ''' </summary>
  Private Function CreateCablePort5() As BusinessObject
    Dim cp5 As CablePort = New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
    cp5.PortConstraint.ReferenceGeometry = CablePort5.Output
    Dim bo As BusinessObject = cp5
    EvaluateCablePort5(bo)
    Return bo
  End Function

  ''' <summary>
  ''' Port 5 mirrors port 2 across z = 0: local (−K, J, −E/2).
  ''' </summary>
  Private Sub EvaluateCablePort5(ByVal businessObject As BusinessObject)
    Dim cp As CablePort = DirectCast(businessObject, CablePort)
    cp.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
    'Place Nozzle 14
    Dim origin As New Vector(-DimK.Value, DimJ.Value, -DimE.Value / 2)
    ' Same angle as the other ports.
    Dim angle As New Vector(0, Math.PI / 2, 0)
    Dim trMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, angle), Matrix4X4)
    cp.Location = trMatrix.Origin
    cp.NormalVector = trMatrix.XAxis
  End Sub

  ''' <summary>
  ''' Creates port index 6 and places it immediately.
  ''' </summary>
  Private Function CreateCablePort6() As BusinessObject
    Dim cp6 As CablePort = New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
    cp6.PortConstraint.ReferenceGeometry = CablePort6.Output
    Dim bo As BusinessObject = cp6
    EvaluateCablePort6(bo)
    Return bo
  End Function

  ''' <summary>
  ''' Port 6 mirrors port 3 across z = 0: local (−K − K/3, −J, −E/2).
  ''' </summary>
  Private Sub EvaluateCablePort6(ByVal businessObject As BusinessObject)
    Dim cp As CablePort = DirectCast(businessObject, CablePort)
    cp.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
    'Place Nozzle 14
    Dim origin As New Vector(-DimK.Value - DimK.Value / 3, -DimJ.Value, -DimE.Value / 2)
    ' Same angle as the other ports.
    Dim angle As New Vector(0, Math.PI / 2, 0)
    Dim trMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, angle), Matrix4X4)
    cp.Location = trMatrix.Origin
    cp.NormalVector = trMatrix.XAxis
  End Sub

  ''' <summary>
  ''' Creates the datum shape at the local origin through the base class and positions it at once
  ''' with EvaluateDatumPoint1.
  ''' </summary>
  Private Function CreateDatumPoint1() As BusinessObject
    Dim loc As New Position(0, 0, 0)
    Dim dat As GenericShape = MyBase.CreateDatumShape("DatumPoint1", CType(256, Ingr.SP3D.Common.Middle.AspectID), CType(0, Ingr.SP3D.Equipment.Middle.Services.AxisDirection), loc, False)
    Dim bo As BusinessObject = dat
    EvaluateDatumPoint1(bo)
    Return bo
  End Function

  ''' <summary>
  ''' Pins the datum to the parent's origin on each evaluation the user does not control, using the
  ''' base method SetChildPositonRelativeToParent.
  ''' </summary>
  Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
    Dim datum As GenericShape = DirectCast(businessObject, GenericShape)
    Dim origin As New Position(0, 0, 0)
    MyBase.SetChildPositonRelativeToParent(datum, origin)
  End Sub

  ''' <summary>
  ''' Returns Math.Atan of d, an angle in radians between −π/2 and π/2.
  ''' </summary>
  Private Function ArcTan(ByVal d As Double) As Double
    Return Math.Atan(d)
  End Function

  ''' <summary>
  ''' Implements ICustomWeightCG; EvaluateAssembly calls it last with the occurrence.
  ''' </summary>
  Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
  End Sub

#Region "Local classes/structures"

  ''' <summary>
  ''' Holds a copy of a pipe port definition's values in public fields; the constructor fills every
  ''' field from the given definition.
  ''' </summary>
  Private Class PipingPort

    ''' <summary>
    ''' The Long fields hold the definition's coded values as they are read.
    ''' </summary>
    Public EndPractice As Long

    Public EndPreparation As Long

    Public EndStandard As Long

    Public FlangeOrHubOutsideDiameter As Double

    Public FlangeOrHubThickness As Double

    Public FlangeOrMechanicalGrooveWidth As Double

    ''' <summary>
    ''' Unlike FlangeProjectionOrSocketOffset, this field is filled only when TerminationClass is 5
    ''' and is 0 otherwise.
    ''' </summary>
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

    ''' <summary>
    ''' Like FlangeProjection, this is non-zero only when TerminationClass is 5;
    ''' SeatingOrGrooveOrSocketDepth always holds the raw value.
    ''' </summary>
    Public SeatingDepth As Double

    Public SeatingOrGrooveOrSocketDepth As Double

    Public TerminationClass As Long

    Public TerminationSubClass As Long

    Public WallThicknessOrGrooveSetback As Double

    ''' <summary>
    ''' Reads each property of the definition once; NPD is split into its size and units.
    ''' </summary>
    Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

      EndPractice = pipePortDef.EndPractice

      EndPreparation = pipePortDef.EndPreparation

      EndStandard = pipePortDef.EndStandard

      FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter

      FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness

      FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth

      ' The raw offset is always kept here, even when FlangeProjection below is set to 0.
      FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

      ' For TerminationClass 5, FlangeProjection and SeatingDepth copy the combined
      ' projection/offset and depth values; for any other class both are 0, so code that reads
      ' these two fields gets 0 unless the class is 5.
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

      ' The size and the unit string are stored separately, so NPD alone does not say which unit
      ' it is in.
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

      ' Copied whatever the termination class, unlike SeatingDepth above.
      SeatingOrGrooveOrSocketDepth = pipePortDef.SeatingOrGrooveOrSocketDepth

      ' Stores the same class value that the earlier branch tested.
      TerminationClass = pipePortDef.TerminationClass

      TerminationSubClass = pipePortDef.TerminationSubClass

      WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback

    End Sub

  End Class

#End Region

End Class
