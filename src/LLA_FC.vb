' Builds the 3D symbol for one equipment part from five catalog dimensions. ConstructOutputs
' sweeps rectangular profiles and places cylinders into the Physical aspect. EvaluateAssembly
' creates or refreshes a datum point and two cable ports on the owning Equipment occurrence. Every
' placement goes through GetTransformationMatrix, and most shapes are also multiplied by one
' shared downward shift, so the body ends up between z = −FC_H and 0. A shape is emitted only when
' the length it sweeps or the cylinder length it gets is positive, so non-positive inputs drop
' that output instead of raising.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Inputs are read from the numbered InputDouble fields. Geometry goes to SimplePhysical, and the
''' datum point and ports are the AssemblyOutput fields maintained in EvaluateAssembly.
''' </summary>
<CacheOption(CacheOptionType.Cacheable)> _
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")>Public Class LLA_FC
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    ''' <summary>
    ''' Set from Occurrence at the start of EvaluateAssembly and read by every port and datum
    ''' Create/Evaluate method, so those must not run before it is assigned. ConstructOutputs never
    ''' touches it.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Indices 1 to 6 are the input positions declared to the framework. The last argument of each
    ''' InputDouble is its default value.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Overall X length: the cable ports sit at ±A/2 and the main body is A/1.08 long (0.66628 with
    ''' the default 0.719582).
    ''' </summary>
    <InputDouble(2, "DimMLLA_A", "Length", 0.719582)> _
    Public DimMLLA_A As InputDouble
    ''' <summary>
    ''' Used only through span = A/1.08 − 2B, which sets the Mount length and the bolt positions.
    ''' With defaults span = 0.66628 − 0.31496 = 0.35132.
    ''' </summary>
    <InputDouble(3, "DimMLLA_FC_B", "B", 0.15748)> _
    Public DimMLLA_FC_B As InputDouble
    ''' <summary>
    ''' Total height. The difference FC_H − H (0.009652 with defaults) is both the Mount height and
    ''' the base downward shift applied to the body.
    ''' </summary>
    <InputDouble(4, "DimMLLA_FC_H", "H", 0.078232)> _
    Public DimMLLA_FC_H As InputDouble
    ''' <summary>
    ''' Most vertical sizes are fractions of H. Body is H/1.8 tall, Body2 is H/9 tall and the LED
    ''' band is H/3 tall. H − H/1.8 − (H − H/1.5) appears often and reduces to H/9.
    ''' </summary>
    <InputDouble(5, "DimMLLA_H", "Height", 0.06858)> _
    Public DimMLLA_H As InputDouble
    ''' <summary>
    ''' Y width. Profiles use W/2, W/1.75, W/1.4 and W/1.6 as half or full widths.
    ''' </summary>
    <InputDouble(6, "DimMLLA_W", "Width", 0.157988)> _
    Public DimMLLA_W As InputDouble

    ''' <summary>
    ''' Kept at the symbol origin by CreateDatumPoint1 and EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutputAttribute(1, "DatumPoint1")> _
    <CustomPropertyManagementAttribute("IJUADATUMSHAPE", CustomPropertyStatus.Controlled)>  _
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' CablePort1 is placed at x = +A/2 and CablePort2 at x = −A/2. Both are recomputed in
    ''' EvaluateAssembly unless the user controls them.
    ''' </summary>
    <AssemblyOutputAttribute(2, "CablePort1")> _
    <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CustomPropertyStatus.PulledByUserChange)> _
    Public CablePort1 As AssemblyOutput

    <AssemblyOutputAttribute(3, "CablePort2")> _
    <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CustomPropertyStatus.PulledByUserChange)> _
    Public CablePort2 As AssemblyOutput

    'Define one composite
    <Aspect("Physical", "Physical Aspect", AspectID.Physical)> _
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Turns a translation and Euler angles in radians (X = bank, Y = heading, Z = attitude) into a
    ''' 4x4 transform. The angles first become a unit quaternion (l1, l2, l3, w), which is then
    ''' expanded into the rotation block at indices 0–10, with the translation at 12–14. The
    ''' function has no declared return type, which is why every caller wraps it in CType. With all
    ''' angles zero every sine is 0 and every cosine 1, so l1 = l2 = l3 = 0, w = 1, and the result
    ''' is a pure translation.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' Half angles are used because a quaternion for a turn of θ is built from sin(θ/2) and
        ' cos(θ/2).
        Dim sinHeading As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosHeading As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinAttitude As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosAttitude As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinBank As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosBank As Double = Math.Cos(eulerAngles.X / 2)

        Dim cosHeadingTimesCosAttitude As Double = cosHeading * cosAttitude
        Dim sinHeadingTimesSinAttitude As Double = sinHeading * sinAttitude
        ' l1, l2 and l3 are the quaternion's vector part and w its scalar part, formed from the
        ' heading, attitude and bank half-angle products.
        Dim l1 As Double = (sinBank * cosHeadingTimesCosAttitude) - (cosBank * sinHeadingTimesSinAttitude)
        Dim l2 As Double = (cosBank * sinHeading * cosAttitude) + (sinBank * cosHeading * sinAttitude)
        Dim l3 As Double = (cosBank * cosHeading * sinAttitude) - (sinBank * sinHeading * cosAttitude)
        Dim w As Double = (cosBank * cosHeadingTimesCosAttitude) + (sinBank * sinHeadingTimesSinAttitude)

        Dim m As New Matrix4X4

        ' Example: attitude PI/2 alone gives l3 = w = 0.7071. Then index 0 = 0, index 1 = 1, index
        ' 4 = −1 and index 10 = 1, a quarter turn about Z. This is used for Bolt and Bolt2.
        m.SetIndexValue(0, (w * w) + (l1 * l1) - (l2 * l2) - (l3 * l3))
        m.SetIndexValue(1, (2 * l1 * l2) + (2 * w * l3))
        ' Example: heading −PI/2 alone gives l2 = −0.7071 and w = 0.7071. Index 2 becomes 1, index
        ' 8 becomes −1, and indices 0 and 10 become 0. All eight Bolt3–Bolt10 cylinders use this.
        m.SetIndexValue(2, (2 * l1 * l3) - (2 * w * l2))
        m.SetIndexValue(3, 0)
        m.SetIndexValue(4, (2 * l1 * l2) - (2 * w * l3))
        m.SetIndexValue(5, (w * w) - (l1 * l1) + (l2 * l2) - (l3 * l3))
        m.SetIndexValue(6, (2 * l2 * l3) + (2 * w * l1))
        m.SetIndexValue(7, 0)
        ' Example: heading PI alone gives l2 = 1 and w = 0. Indices 0 and 10 become −1 while index
        ' 5 stays 1, so X and Z are negated. Terminal2 and Terminal3 are turned round this way.
        m.SetIndexValue(8, (2 * l1 * l3) + (2 * w * l2))
        m.SetIndexValue(9, (2 * l2 * l3) - (2 * w * l1))
        m.SetIndexValue(10, (w * w) - (l1 * l1) - (l2 * l2) + (l3 * l3))
        m.SetIndexValue(11, 0)
        ' The translation is stored apart from the rotation, so the rotation does not alter it
        ' inside this matrix.
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)
        m.SetIndexValue(15, 1)

        Return m
    End Function

    ''' <summary>
    ''' Each block below sets a local translation and rotation, multiplies the shared base matrix by
    ''' it, and builds its shape about the local origin. The shape is then moved with Transform and
    ''' stored under a string key. Blocks are independent, except that the two pipeort matrices must
    ''' be assigned before the bolt pairs that read them.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        Try
            ' The helper is used only for CreateCylinder. The box shapes are Projection3d objects
            ' built directly.
            Dim symbolGeometryHelper As New SymbolGeometryHelper
            'based on the same Origin
            Dim triangleMatrix As Matrix4X4 = New Matrix4X4
            Dim cylinderMatrix As Matrix4X4 = New Matrix4X4
            Dim pipeMatrix As Matrix4X4 = New Matrix4X4

            ' These start as fresh matrices, but every one is overwritten by
            ' GetTransformationMatrix before it is read.
            Dim triangleMatrixTransMatBase As New Matrix4X4
            Dim triangleMatrixRotateMatBase As New Matrix4X4
            Dim cylinderMatrixTransMatBase As New Matrix4X4
            Dim cylinderMatrixRotateMatBase As New Matrix4X4
            Dim pipeMatrixRotateMatBase As New Matrix4X4

            ' Four bolt corners share these two variables. Each is reassigned before its pair of
            ' bolts, so moving a bolt block past a reassignment changes which corner it lands on.
            Dim pipeortMatrix1TransMatBase As New Matrix4X4
            Dim pipeortMatrix2TransMatBase As New Matrix4X4

            ' Base shift of −(FC_H − H) in z, which is −0.009652 with defaults. It moves the body,
            ' built between z = −H and 0, down to between −FC_H and −(FC_H − H), leaving the top
            ' band for the Mount pieces.
            Dim translationVector As New Vector(0.0, 0.0, -(DimMLLA_FC_H.Value - DimMLLA_H.Value))
            Dim rotationVector As New Vector(0.0, 0.0, 0.0)
            ' Both bases are the same pure translation; they are kept in separate variables for
            ' boxes and cylinders.
            triangleMatrixTransMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
            cylinderMatrixTransMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)

            ' A/1.08 > 0 holds exactly when A > 0. Every guard in this method tests the length
            ' about to be swept or the cylinder length, so a non-positive value leaves that output
            ' unset.
            If (DimMLLA_A.Value / 1.08 > 0) Then
                ' The x offset of −L/2 with L = A/1.08 centres the sweep, which runs along +X by
                ' L. The z offset −(H/1.8)/2 − H/9 puts Body's top at −H/9 and its bottom at
                ' −H/1.5.
                translationVector = New Vector(-(DimMLLA_A.Value / 1.08) / 2, 0.0, -(DimMLLA_H.Value / 1.8) / 2 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)))
                rotationVector = New Vector(0.0, 0.0, 0.0)
                triangleMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                ' Both factors are pure translations, so the product is a translation by their
                ' sum. With defaults that is z = −0.009652 − 0.02667 = −0.036322.
                triangleMatrix = triangleMatrixTransMatBase * triangleMatrixRotateMatBase
                ' The box is not built through the helper, so its placement comes only from the
                ' Transform call. Resetting the helper in every block keeps each block free of
                ' what an earlier one left active.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Five points close a four-sided outline in the YZ plane at x = 0, with the last
                ' point repeating the first. It is W wide and H/1.8 tall, 0.157988 by 0.0381 with
                ' defaults.
                Dim ctPointsTriangle As Collection(Of Position) = New Collection(Of Position)
                ctPointsTriangle.Add(New Position(0.0, -(DimMLLA_W.Value / 2), -((DimMLLA_H.Value / 1.8) / 2), False))
                ctPointsTriangle.Add(New Position(0.0, (DimMLLA_W.Value / 2), -((DimMLLA_H.Value / 1.8) / 2), False))
                ctPointsTriangle.Add(New Position(0.0, (DimMLLA_W.Value / 2), (DimMLLA_H.Value / 1.8) / 2, False))
                ctPointsTriangle.Add(New Position(0.0, -(DimMLLA_W.Value / 2), (DimMLLA_H.Value / 1.8) / 2, False))
                ctPointsTriangle.Add(New Position(0.0, -(DimMLLA_W.Value / 2), -((DimMLLA_H.Value / 1.8) / 2), False))
                Dim triangle As Geometry3d
                ' Swept along +X for A/1.08.
                triangle = New Projection3d(New LineString3d(ctPointsTriangle), New Vector(1, 0, 0), (DimMLLA_A.Value / 1.08), True)
                triangle.Transform(triangleMatrix)
                ' Each string key is assigned at most once per run; the key is how the aspect
                ' names this output.
                SimplePhysical.Outputs("Body") = triangle
            End If


            ' Second slab stacked on Body: H/9 tall (0.00762 with defaults) and W/1.75 wide.
            ' Centred at z = −H/18, it spans −H/9 to 0 before the base shift, meeting Body's top
            ' face.
            If (DimMLLA_A.Value / 1.08 > 0) Then
                translationVector = New Vector(-(DimMLLA_A.Value / 1.08) / 2, 0.0, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2)
                rotationVector = New Vector(0.0, 0.0, 0.0)
                triangleMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                triangleMatrix = triangleMatrixTransMatBase * triangleMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim ctPointsTriangle2 As Collection(Of Position) = New Collection(Of Position)
                ctPointsTriangle2.Add(New Position(0.0, -(DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                ctPointsTriangle2.Add(New Position(0.0, (DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                ctPointsTriangle2.Add(New Position(0.0, (DimMLLA_W.Value / 1.75) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                ctPointsTriangle2.Add(New Position(0.0, -(DimMLLA_W.Value / 1.75) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                ctPointsTriangle2.Add(New Position(0.0, -(DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                Dim triangle2 As Geometry3d
                triangle2 = New Projection3d(New LineString3d(ctPointsTriangle2), New Vector(1, 0, 0), (DimMLLA_A.Value / 1.08), True)
                triangle2.Transform(triangleMatrix)
                SimplePhysical.Outputs("Body2") = triangle2
            End If

            ' H/3.5 (0.019594 with defaults) is the third CreateCylinder argument, the one this
            ' guard protects. The second argument reduces to (H/9 + H/18)/2 = H/12.
            If (DimMLLA_H.Value / 3.5 > 0) Then
                ' With D = A − A/1.08, the bracket D/12 + (D − D/12)/2.2 equals D/2, so the x
                ' expression is (A/1.08 − 2B)/2.5. With defaults that is 0.35132 / 2.5 = 0.14053,
                ' and y = −W/2.5 = −0.063195.
                translationVector = New Vector((DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2) / 2.5, -(DimMLLA_W.Value) / 2.5, 0.0)
                ' Attitude PI/2 is the quarter turn about Z from the worked example in
                ' GetTransformationMatrix.
                rotationVector = New Vector(0.0, 0.0, PI / 2)
                cylinderMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                cylinderMatrix = cylinderMatrixTransMatBase * cylinderMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim cylinder As Geometry3d
                cylinder = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, (DimMLLA_H.Value / 3.5))
                cylinder.Transform(cylinderMatrix)
                SimplePhysical.Outputs("Bolt") = cylinder
            End If

            ' Mirror of Bolt at −x, with the same y, rotation and size.
            If (DimMLLA_H.Value / 3.5 > 0) Then
                translationVector = New Vector(-(DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2) / 2.5, -(DimMLLA_W.Value) / 2.5, 0.0)
                rotationVector = New Vector(0.0, 0.0, PI / 2)
                cylinderMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                cylinderMatrix = cylinderMatrixTransMatBase * cylinderMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim cylinder2 As Geometry3d
                cylinder2 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, (DimMLLA_H.Value / 3.5))
                cylinder2.Transform(cylinderMatrix)
                SimplePhysical.Outputs("Bolt2") = cylinder2
            End If

            ' H − H/1.5 = H/3, so this profile is (H/3)/1.5 = H/4.5 tall and W/1.4 wide. The z
            ' centre −H/9 − H/1.5 puts its top at −H/1.5, Body's bottom. The sweep starts at x =
            ' A/3.1 (0.23212 with defaults), is not centred, and runs for A/10.
            If (DimMLLA_A.Value / 10 > 0) Then
                translationVector = New Vector(DimMLLA_A.Value / 3.1, 0.0, -((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2 - DimMLLA_H.Value / 1.5)
                rotationVector = New Vector(0.0, 0.0, 0.0)
                triangleMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                triangleMatrix = triangleMatrixTransMatBase * triangleMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim ctPointsTriangle3 As Collection(Of Position) = New Collection(Of Position)
                ctPointsTriangle3.Add(New Position(0.0, -(DimMLLA_W.Value / 1.4) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2, False))
                ctPointsTriangle3.Add(New Position(0.0, (DimMLLA_W.Value / 1.4) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2, False))
                ctPointsTriangle3.Add(New Position(0.0, (DimMLLA_W.Value / 1.4) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2, False))
                ctPointsTriangle3.Add(New Position(0.0, -(DimMLLA_W.Value / 1.4) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2, False))
                ctPointsTriangle3.Add(New Position(0.0, -(DimMLLA_W.Value / 1.4) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2, False))
                Dim triangle3 As Geometry3d
                triangle3 = New Projection3d(New LineString3d(ctPointsTriangle3), New Vector(1, 0, 0), (DimMLLA_A.Value / 10), True)
                triangle3.Transform(triangleMatrix)
                SimplePhysical.Outputs("Housing") = triangle3
            End If

            ' Profile H/3 tall, centred at z = H/6 − H, so it fills the lowest band from −H to
            ' −H/1.5, just under Body. The sweep of A/1.5 (0.479721) starts at x = −(A/1.5)/1.75
            ' (−0.274126) and ends at 0.205595.
            If (DimMLLA_A.Value / 1.5 > 0) Then
                translationVector = New Vector(-(DimMLLA_A.Value / 1.5) / 1.75, 0.0, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2 - DimMLLA_H.Value)
                rotationVector = New Vector(0.0, 0.0, 0.0)
                triangleMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                triangleMatrix = triangleMatrixTransMatBase * triangleMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim ctPointsTriangle4 As Collection(Of Position) = New Collection(Of Position)
                ctPointsTriangle4.Add(New Position(0.0, -(DimMLLA_W.Value / 1.4) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                ctPointsTriangle4.Add(New Position(0.0, (DimMLLA_W.Value / 1.4) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                ctPointsTriangle4.Add(New Position(0.0, (DimMLLA_W.Value / 1.4) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                ctPointsTriangle4.Add(New Position(0.0, -(DimMLLA_W.Value / 1.4) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                ctPointsTriangle4.Add(New Position(0.0, -(DimMLLA_W.Value / 1.4) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                Dim triangle4 As Geometry3d
                triangle4 = New Projection3d(New LineString3d(ctPointsTriangle4), New Vector(1, 0, 0), (DimMLLA_A.Value / 1.5), True)
                triangle4.Transform(triangleMatrix)
                SimplePhysical.Outputs("LED") = triangle4
            End If

            ' The guard reduces to A/1.08 − 2B > 0. If 2B reaches A/1.08, the three Mount pieces
            ' are skipped while the bolt blocks, which are not guarded by span, still run.
            If (DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2 > 0) Then
                ' This x is again −span/2, which centres the sweep. z = (FC_H − H)/2 with a
                ' half-height of (FC_H − H)/2 gives 0 to FC_H − H. The base shift brings that to
                ' −(FC_H − H) to 0, the top of the symbol.
                translationVector = New Vector(-(DimMLLA_A.Value - (((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 + (DimMLLA_FC_B.Value * 2))) / 2, 0.0, (DimMLLA_FC_H.Value - DimMLLA_H.Value) / 2)
                rotationVector = New Vector(0.0, 0.0, 0.0)
                triangleMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                triangleMatrix = triangleMatrixTransMatBase * triangleMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' W/1.6 wide (0.0987425 with defaults) and FC_H − H tall.
                Dim ctPointsTriangle5 As Collection(Of Position) = New Collection(Of Position)
                ctPointsTriangle5.Add(New Position(0.0, -(DimMLLA_W.Value / 1.6) / 2, -(DimMLLA_FC_H.Value - DimMLLA_H.Value) / 2, False))
                ctPointsTriangle5.Add(New Position(0.0, (DimMLLA_W.Value / 1.6) / 2, -(DimMLLA_FC_H.Value - DimMLLA_H.Value) / 2, False))
                ctPointsTriangle5.Add(New Position(0.0, (DimMLLA_W.Value / 1.6) / 2, (DimMLLA_FC_H.Value - DimMLLA_H.Value) / 2, False))
                ctPointsTriangle5.Add(New Position(0.0, -(DimMLLA_W.Value / 1.6) / 2, (DimMLLA_FC_H.Value - DimMLLA_H.Value) / 2, False))
                ctPointsTriangle5.Add(New Position(0.0, -(DimMLLA_W.Value / 1.6) / 2, -(DimMLLA_FC_H.Value - DimMLLA_H.Value) / 2, False))
                Dim triangle5 As Geometry3d
                triangle5 = New Projection3d(New LineString3d(ctPointsTriangle5), New Vector(1, 0, 0), (DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2), True)
                triangle5.Transform(triangleMatrix)
                SimplePhysical.Outputs("Mount") = triangle5
            End If

            If (DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2 > 0) Then
                ' Thin plate H/12 wide in Y, centred at y = H/24 + W/3.2, so its inner face
                ' touches Mount's +Y face at W/3.2. It is 1.5Δ tall (Δ = FC_H − H) and centred at
                ' Δ/4, spanning −0.5Δ to Δ, which is −1.5Δ to 0 after the base shift.
                translationVector = New Vector(-(DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2) / 2, DimMLLA_H.Value / 12 / 2 + DimMLLA_W.Value / 1.6 / 2, (DimMLLA_FC_H.Value - DimMLLA_H.Value) / 4)
                rotationVector = New Vector(0.0, 0.0, 0.0)
                triangleMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                triangleMatrix = triangleMatrixTransMatBase * triangleMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim ctPointsTriangle6 As Collection(Of Position) = New Collection(Of Position)
                ctPointsTriangle6.Add(New Position(0.0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                ctPointsTriangle6.Add(New Position(0.0, (DimMLLA_H.Value / 12) / 2, -(DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                ctPointsTriangle6.Add(New Position(0.0, (DimMLLA_H.Value / 12) / 2, (DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                ctPointsTriangle6.Add(New Position(0.0, -(DimMLLA_H.Value / 12) / 2, (DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                ctPointsTriangle6.Add(New Position(0.0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                Dim triangle6 As Geometry3d
                triangle6 = New Projection3d(New LineString3d(ctPointsTriangle6), New Vector(1, 0, 0), (DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2), True)
                triangle6.Transform(triangleMatrix)
                SimplePhysical.Outputs("Mount2") = triangle6
            End If

            If (DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2 > 0) Then
                ' Mirror of Mount2 on the −Y side of Mount.
                translationVector = New Vector(-(DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2) / 2, -(DimMLLA_H.Value / 12) / 2 - DimMLLA_W.Value / 1.6 / 2, (DimMLLA_FC_H.Value - DimMLLA_H.Value) / 4)
                rotationVector = New Vector(0.0, 0.0, 0.0)
                triangleMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                triangleMatrix = triangleMatrixTransMatBase * triangleMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim ctPointsTriangle7 As Collection(Of Position) = New Collection(Of Position)
                ctPointsTriangle7.Add(New Position(0.0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                ctPointsTriangle7.Add(New Position(0.0, (DimMLLA_H.Value / 12) / 2, -(DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                ctPointsTriangle7.Add(New Position(0.0, (DimMLLA_H.Value / 12) / 2, (DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                ctPointsTriangle7.Add(New Position(0.0, -(DimMLLA_H.Value / 12) / 2, (DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                ctPointsTriangle7.Add(New Position(0.0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_FC_H.Value - DimMLLA_H.Value) * 1.5 / 2, False))
                Dim triangle7 As Geometry3d
                triangle7 = New Projection3d(New LineString3d(ctPointsTriangle7), New Vector(1, 0, 0), (DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2), True)
                triangle7.Transform(triangleMatrix)
                SimplePhysical.Outputs("Mount3") = triangle7
            End If

            ' The cylinder length is D/12 with D = A − A/1.08 (0.004442 with defaults). The second
            ' argument (H/1.8 + H/9)/2 reduces to H/3. It sits at x = A/2.16, Body's +X end, at z
            ' = −H/3, the mid-height of Body and Body2 combined.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then
                translationVector = New Vector(DimMLLA_A.Value / 1.08 / 2, 0.0, -((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2)
                rotationVector = New Vector(0.0, 0.0, 0.0)
                cylinderMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                cylinderMatrix = cylinderMatrixTransMatBase * cylinderMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim cylinder3 As Geometry3d
                cylinder3 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                cylinder3.Transform(cylinderMatrix)
                SimplePhysical.Outputs("Terminal") = cylinder3
            End If

            ' The length (D − D/12)/2.2 reduces to 5D/12 (0.022209). The z offset −2H/9 − H/9 =
            ' −H/3 keeps it on Terminal's axis. Arithmetic check with defaults: A/2 − 5D/12 =
            ' 0.359791 − 0.022209 = 0.337582, which equals A/2.16 + D/12 = 0.33314 + 0.004442.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2 > 0 Then
                translationVector = New Vector(DimMLLA_A.Value / 2, 0.0, -((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 2 - ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6)
                rotationVector = New Vector(0.0, PI, 0.0)
                cylinderMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                cylinderMatrix = cylinderMatrixTransMatBase * cylinderMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim cylinder4 As Geometry3d
                cylinder4 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2)
                cylinder4.Transform(cylinderMatrix)
                SimplePhysical.Outputs("Terminal2") = cylinder4
            End If

            ' Mirror of Terminal at x = −A/2.16, with heading PI negating its X and Z axes.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then
                translationVector = New Vector(-(DimMLLA_A.Value / 1.08) / 2, 0.0, -((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2)
                rotationVector = New Vector(0.0, PI, 0.0)
                cylinderMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                cylinderMatrix = cylinderMatrixTransMatBase * cylinderMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim cylinder5 As Geometry3d
                cylinder5 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)
                cylinder5.Transform(cylinderMatrix)
                SimplePhysical.Outputs("Terminal3") = cylinder5
            End If

            ' Mirror of Terminal2 at x = −A/2. Here the rotation is zero, the opposite of
            ' Terminal2's heading PI.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2 > 0 Then
                translationVector = New Vector(-DimMLLA_A.Value / 2, 0.0, -((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 2 - ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6)
                rotationVector = New Vector(0.0, 0.0, 0.0)
                cylinderMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                cylinderMatrix = cylinderMatrixTransMatBase * cylinderMatrixRotateMatBase
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim cylinder6 As Geometry3d
                cylinder6 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimMLLA_H.Value / 1.8) + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 2, (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2)
                cylinder6.Transform(cylinderMatrix)
                SimplePhysical.Outputs("Terminal4") = cylinder6
            End If

            ' Corner (+x, +y) for Bolt3 and Bolt4: x = span/2.2 (0.159691 with defaults), y =
            ' (W/1.6)/3.2 (0.030857).
            translationVector = New Vector((DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2) / 2.2, DimMLLA_W.Value / 1.6 / 3.2, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            pipeortMatrix1TransMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)

            ' The guard H/12 > 0 is just H > 0. The local lift is FC_H − H with heading −PI/2.
            ' Length is H/12, and the second argument is (H/9 + H/10)/2.
            If DimMLLA_H.Value / 12 > 0 Then
                translationVector = New Vector(0.0, 0.0, (DimMLLA_FC_H.Value - DimMLLA_H.Value))
                rotationVector = New Vector(0.0, -PI / 2, 0.0)
                pipeMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                pipeMatrix = pipeortMatrix1TransMatBase * pipeMatrixRotateMatBase
                ' The base shift is applied last, after the corner and lift are combined. The same
                ' three-factor product is repeated for all eight bolts.
                pipeMatrix = cylinderMatrixTransMatBase * pipeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim pipe As Geometry3d
                pipe = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 10) / 2, (DimMLLA_H.Value / 12))
                pipe.Transform(pipeMatrix)
                SimplePhysical.Outputs("Bolt3") = pipe
            End If

            ' Bolt4's lift is Bolt3's plus H/12, exactly Bolt3's length, so the two stack. Bolt4
            ' is H/8 long with a second argument of H/16.
            If DimMLLA_H.Value / 8 > 0 Then
                translationVector = New Vector(0.0, 0.0, (DimMLLA_FC_H.Value - DimMLLA_H.Value) + DimMLLA_H.Value / 12)
                rotationVector = New Vector(0.0, -PI / 2, 0.0)
                pipeMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                pipeMatrix = pipeortMatrix1TransMatBase * pipeMatrixRotateMatBase
                pipeMatrix = cylinderMatrixTransMatBase * pipeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim pipe2 As Geometry3d
                pipe2 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value / 8))
                pipe2.Transform(pipeMatrix)
                SimplePhysical.Outputs("Bolt4") = pipe2
            End If

            ' Corner (+x, −y) for Bolt5 and Bolt6, reusing the second pipeort variable.
            translationVector = New Vector((DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2) / 2.2, -(DimMLLA_W.Value / 1.6) / 3.2, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            pipeortMatrix2TransMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)

            If DimMLLA_H.Value / 12 > 0 Then
                translationVector = New Vector(0.0, 0.0, (DimMLLA_FC_H.Value - DimMLLA_H.Value))
                rotationVector = New Vector(0.0, -PI / 2, 0.0)
                pipeMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                pipeMatrix = pipeortMatrix2TransMatBase * pipeMatrixRotateMatBase
                pipeMatrix = cylinderMatrixTransMatBase * pipeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim pipe3 As Geometry3d
                pipe3 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 10) / 2, (DimMLLA_H.Value / 12))
                pipe3.Transform(pipeMatrix)
                SimplePhysical.Outputs("Bolt5") = pipe3
            End If

            If DimMLLA_H.Value / 8 > 0 Then
                translationVector = New Vector(0.0, 0.0, (DimMLLA_FC_H.Value - DimMLLA_H.Value) + DimMLLA_H.Value / 12)
                rotationVector = New Vector(0.0, -PI / 2, 0.0)
                pipeMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                pipeMatrix = pipeortMatrix2TransMatBase * pipeMatrixRotateMatBase
                pipeMatrix = cylinderMatrixTransMatBase * pipeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim pipe4 As Geometry3d
                pipe4 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value / 8))
                pipe4.Transform(pipeMatrix)
                SimplePhysical.Outputs("Bolt6") = pipe4
            End If

            ' Corner (−x, +y): pipeortMatrix1TransMatBase is reassigned here, so Bolt7 and Bolt8
            ' no longer share Bolt3's position.
            translationVector = New Vector(-(DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2) / 2.2, DimMLLA_W.Value / 1.6 / 3.2, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            pipeortMatrix1TransMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)

            If (DimMLLA_H.Value / 12 > 0) Then
                translationVector = New Vector(0.0, 0.0, (DimMLLA_FC_H.Value - DimMLLA_H.Value))
                rotationVector = New Vector(0.0, -PI / 2, 0.0)
                pipeMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                pipeMatrix = pipeortMatrix1TransMatBase * pipeMatrixRotateMatBase
                pipeMatrix = cylinderMatrixTransMatBase * pipeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim pipe5 As Geometry3d
                pipe5 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 10) / 2, (DimMLLA_H.Value / 12))
                pipe5.Transform(pipeMatrix)
                SimplePhysical.Outputs("Bolt7") = pipe5
            End If

            If DimMLLA_H.Value / 8 > 0 Then
                translationVector = New Vector(0.0, 0.0, (DimMLLA_FC_H.Value - DimMLLA_H.Value) + DimMLLA_H.Value / 12)
                rotationVector = New Vector(0.0, -PI / 2, 0.0)
                pipeMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                pipeMatrix = pipeortMatrix1TransMatBase * pipeMatrixRotateMatBase
                pipeMatrix = cylinderMatrixTransMatBase * pipeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim pipe6 As Geometry3d
                pipe6 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value / 8))
                pipe6.Transform(pipeMatrix)
                SimplePhysical.Outputs("Bolt8") = pipe6
            End If

            ' Corner (−x, −y). Bolt10 is built before Bolt9, which is harmless because each block
            ' forms its own matrix from the corner.
            translationVector = New Vector(-(DimMLLA_A.Value - ((DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 + (DimMLLA_A.Value - DimMLLA_A.Value / 1.08 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12) / 2.2) * 2 - DimMLLA_FC_B.Value * 2) / 2.2, -(DimMLLA_W.Value / 1.6) / 3.2, 0.0)
            rotationVector = New Vector(0.0, 0.0, 0.0)
            pipeortMatrix2TransMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)

            If DimMLLA_H.Value / 8 > 0 Then
                translationVector = New Vector(0.0, 0.0, (DimMLLA_FC_H.Value - DimMLLA_H.Value) + DimMLLA_H.Value / 12)
                rotationVector = New Vector(0.0, -PI / 2, 0.0)
                pipeMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                pipeMatrix = pipeortMatrix2TransMatBase * pipeMatrixRotateMatBase
                pipeMatrix = cylinderMatrixTransMatBase * pipeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim pipe8 As Geometry3d
                pipe8 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value / 8) / 2, (DimMLLA_H.Value / 8))
                pipe8.Transform(pipeMatrix)
                SimplePhysical.Outputs("Bolt10") = pipe8
            End If

            If DimMLLA_H.Value / 12 > 0 Then
                translationVector = New Vector(0.0, 0.0, (DimMLLA_FC_H.Value - DimMLLA_H.Value))
                rotationVector = New Vector(0.0, -PI / 2, 0.0)
                pipeMatrixRotateMatBase = CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
                pipeMatrix = pipeortMatrix2TransMatBase * pipeMatrixRotateMatBase
                pipeMatrix = cylinderMatrixTransMatBase * pipeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim pipe7 As Geometry3d
                pipe7 = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 10) / 2, (DimMLLA_H.Value / 12))
                pipe7.Transform(pipeMatrix)
                SimplePhysical.Outputs("Bolt9") = pipe7
            End If

        Catch ex As Exception
            ' Rethrown with Throw, keeping the original stack trace; nothing is handled here.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the symbol
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' The Equipment cast on the next line must precede every Create/Evaluate call below, since
        ' they all read _equipment. If Occurrence is not Equipment, CType throws and the exception
        ' is rethrown.
        Try
            ' Fill the equipment data
            _equipment = CType(Occurrence, Equipment)
            ' Same pattern for each output: do nothing if the user deleted it, create it when
            ' missing, otherwise recompute only when it is not under user control.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' Set after creation as well, so a new output also gets it. Independent deletion
                ' is allowed exactly when the user controls the output.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ' CablePort1 follows the same pattern through CreateCablePort1 and EvaluateCablePort1.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' CablePort2 follows the same pattern through its own pair of methods.
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                Else
                    If Not IsBehaviorControlledByUser(CablePort2.Output) Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' EvaluateWeightCG has an empty body, so this call changes nothing.
            EvaluateWeightCG(Occurrence)

        Catch e As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Creates port number 1 on the equipment, keyed by the part's part number. Placement is
    ''' delegated to EvaluateCablePort1, so creation and refresh share one formula.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = cablePort

        EvaluateCablePort1(businessObject)

        Return businessObject
    End Function
    ''' <summary>
    ''' z reduces to −FC_H + H/3 + H/3.6 + H/18 = −FC_H + 2H/3 (−0.032512 with defaults). That
    ''' equals the Terminal axis after the base shift, −(FC_H − H) − H/3. x = A/2 is the outer end
    ''' reached by Terminal2.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.OnAxis
        Dim translationVector As New Vector(DimMLLA_A.Value / 2, 0.0, -DimMLLA_FC_H.Value + (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + (DimMLLA_H.Value) / 1.8 / 2 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2)
        Dim rotationVector As New Vector(0.0, 0.0, 0.0)
        ' Unlike the geometry, ports are placed in model space by pre-multiplying the equipment
        ' matrix. The local rotation is the identity, so the rotation part of m is the equipment's
        ' own and NormalVector is the equipment's X axis.
        Dim m As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
        cablePort.Location = m.Origin
        cablePort.NormalVector = m.XAxis
    End Sub
    ''' <summary>
    ''' Port number 2, created the same way as port 1.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As BusinessObject = cablePort

        EvaluateCablePort2(businessObject)

        Return businessObject
    End Function
    ''' <summary>
    ''' Mirror of port 1 at x = −A/2 and the same z. Its normal is also m.XAxis, so both ports get
    ''' the same direction.
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.OnAxis
        Dim translationVector As New Vector(-DimMLLA_A.Value / 2, 0.0, -DimMLLA_FC_H.Value + (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 1.8 / 2 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2)
        Dim rotationVector As New Vector(0.0, 0.0, 0.0)
        Dim m As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector, rotationVector), Matrix4X4)
        cablePort.Location = m.Origin
        cablePort.NormalVector = m.XAxis
    End Sub
    ''' <summary>
    ''' Creates a point-type datum shape at the origin with the X axis as its direction, then places
    ''' it through EvaluateDatumPoint1.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim position As New Position(0, 0, 0)
        Dim genericShape As GenericShape = CreateDatumShape("DatumPoint1", _
                                                              AspectID.Point, _
                                                              AxisDirection.XAxis, _
                                                              position, _
                                                              False)
        Dim businessObject As BusinessObject = genericShape

        EvaluateDatumPoint1(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Re-pins the datum to the parent origin on every evaluation that is not under user control.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim genericShape As GenericShape = CType(businessObject, GenericShape)
        Dim position As New Position(0, 0, 0)
        Me.SetChildPositonRelativeToParent(genericShape, position)
    End Sub
    ''' <summary>
    ''' Returns Math.Atan of d, in radians within (−PI/2, PI/2).
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Dim c As Double
        c = Math.Atan(d)
        Return c
    End Function

    ''' <summary>
    ''' Holds a flat copy of a PipePortDef's catalog values, filled field by field in the
    ''' constructor.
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
            ' Only for a plain-end termination class do FlangeProjection and SeatingDepth copy the
            ' catalog values; any other class gets 0 for both. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are copied in every case.
            If pipePortDef.TerminationClass = Ingr.SP3D.ReferenceData.Middle.TerminatingClass.TERMINATION_PLAIN_END Then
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
            ' Both termination values are cast to the TerminatingClass enum and then stored in
            ' Long fields.
            TerminationClass = CType(pipePortDef.TerminationClass, Ingr.SP3D.ReferenceData.Middle.TerminatingClass)
            TerminationSubClass = CType(pipePortDef.TerminationSubClass, Ingr.SP3D.ReferenceData.Middle.TerminatingClass)
            WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback
        End Sub
    End Class
    ''' <summary>
    ''' Implements ICustomWeightCG with an empty body, so no weight or centre of gravity is computed
    ''' here.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub
End Class
