' Builds the physical shapes and the connection outputs of a pole-mounted assembly. The assembly
' has two pole clamps with lower straps and brackets at x = ±DimBMGap2/2, a stacked body and cover
' below them, two conduit cones, a datum point and three cable ports. ConstructOutputs models each
' solid at its own origin and places it through a chain of transforms from
' GetTransformationMatrix: the part's local offset and angles, then its group frame, then the
' backing plate frame. EvaluateAssembly first sets _equipment from the occurrence and then creates
' or refreshes each assembly output; the port methods read _equipment and the same inputs, so they
' only work after that cast. Most offsets are derived from the pole radius, clamp gap and sheet
' thickness so that plates, straps, bridges and nuts meet face to face.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services


''' <summary>
''' Symbol definition for the whole assembly. The attributes mark it as non-cached with variable
''' outputs. Each InputDouble attribute below gives its input an index, a name, a label and a
''' default value, and those defaults are the values used in the worked numbers throughout this
''' class.
''' </summary>
<CacheOption(CacheOptionType.NonCached)>
<VariableOutputs>
<SymbolVersion("1.0.0.0")>
Public Class PLLA_PMK
    Inherits EquipmentAssemblyDefinition

    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

    'Variable to get the equipment object and the inputs parameters
    Private _equipment As Equipment

    ''' <summary>
    ''' Input 1 is the catalog part. The thirteen numeric inputs take indexes 2 to 14 in the order
    ''' their attributes number them, so inserting an input means renumbering the ones after it.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Drives the bracket layout and parts of the body: the bracket nuts sit at ±half of it
    ''' (±0.0254 by default), the bracket tabs, uprights and bridge scale with it, LED Body 1 is 1.6
    ''' times it deep, and both conduit cone sizes are fractions of it.
    ''' </summary>
    <InputDouble(2, "DimBMGap1", "Body Mount Gap 1", 0.0508)>
    Public DimBMGap1 As InputDouble

    ''' <summary>
    ''' Spacing of the two clamp groups along X. Body mounts, brackets and top clamps sit at ±half
    ''' of it (±0.263525 by default). It also sets the X length of LED Body 1 (1.1 times) and LED
    ''' Body 2 (1.13 times), and the leftover length of the conduit cones.
    ''' </summary>
    <InputDouble(3, "DimBMGap2", "Body Mount Gap 2", 0.52705)>
    Public DimBMGap2 As InputDouble

    ''' <summary>
    ''' Sheet thickness of every clamp and bracket plate, strap, bridge and ring. Plates whose
    ''' extrusion depth is this value are skipped when it is not positive. Nut, strap and bridge
    ''' offsets step by halves and multiples of it, which keeps those parts touching when it
    ''' changes.
    ''' </summary>
    <InputDouble(4, "DimBracketThk", "Bracket Thickness", 0.00254)>
    Public DimBracketThk As InputDouble

    ''' <summary>
    ''' Split between the upper and lower clamp halves: clamp plates meet the pole at z = ±half of
    ''' it from the clamp centre. It must not exceed the pole radius (0.020955 by default), or the
    ''' Math.Sqrt and Math.Asin terms below return NaN and the placements become undefined.
    ''' </summary>
    <InputDouble(5, "DimClampGap", "Clamp Gap", 0.00508)>
    Public DimClampGap As InputDouble

    ''' <summary>
    ''' Drop from the clamp centre line to the bracket plane: bracket frames sit at z =
    ''' −ClampHeight. The strap and bridge formulas split that drop at 0.8 and 0.2 of it; with the
    ''' default 0.052324, 0.8 × ClampHeight = 0.0418592 and 0.2 × ClampHeight = 0.0104648.
    ''' </summary>
    <InputDouble(6, "DimClampHeight", "Clamp Height", 0.052324)>
    Public DimClampHeight As InputDouble

    ''' <summary>
    ''' Width along the pole axis of every clamp plate, strap, ring and bridge. It is also the clamp
    ''' plate tab length (1.2 times it to the tip) and the outward offset of the clamp nuts and
    ''' bolts (0.6 times it, 0.01524 by default).
    ''' </summary>
    <InputDouble(7, "DimClampWidth", "Clamp Width", 0.0254)>
    Public DimClampWidth As InputDouble

    ''' <summary>
    ''' Together with DimHeight, places the LED height frame and cable ports 1 and 2 at z =
    ''' −(DimHeight − DimCPHeight) − DimClampHeight. With the defaults that is −(0.112268 − 0.08382)
    ''' − 0.052324 = −0.080772.
    ''' </summary>
    <InputDouble(8, "DimCPHeight", "Conduit Port Height", 0.08382)>
    Public DimCPHeight As InputDouble

    ''' <summary>
    ''' Height of the body stack: Body 1 takes 0.4 of it, Body 2 takes 0.3 and Cover 1 takes 0.1.
    ''' Cover 2 is a half round of radius 0.2 of it below Cover 1.
    ''' </summary>
    <InputDouble(9, "DimHeight", "Height", 0.112268)>
    Public DimHeight As InputDouble

    ''' <summary>
    ''' Sets the X length of LED Cover 1 (±half of it, ±0.3048 by default) and the length of the
    ''' Cover 2 half round, which is 0.8 of it.
    ''' </summary>
    <InputDouble(10, "DimLEDLength", "LED Length", 0.6096)>
    Public DimLEDLength As InputDouble

    ''' <summary>
    ''' Y width of LED Cover 1, split evenly about y = 0 (±0.075311 by default).
    ''' </summary>
    <InputDouble(11, "DimLEDWidth", "LED Width", 0.150622)>
    Public DimLEDWidth As InputDouble

    ''' <summary>
    ''' Distance between the two conduit port points at x = ±DimLength/2. The cones between each
    ''' port point and LED Body 1 take the leftover (DimLength − 1.1 × DimBMGap2)/2, which is
    ''' 0.0395605 with the defaults.
    ''' </summary>
    <InputDouble(12, "DimLength", "Length", 0.658876)>
    Public DimLength As InputDouble

    ''' <summary>
    ''' Half of this value, the pole radius R, is the inner radius of every clamp ring and of the
    ''' circle on which the clamp plates and straps touch the pole.
    ''' </summary>
    <InputDouble(13, "DimPoleDiameter", "Pole Diameter", 0.04191)>
    Public DimPoleDiameter As InputDouble

    ''' <summary>
    ''' Y width of LED Body 2, split evenly about y = 0 (±0.08763 by default).
    ''' </summary>
    <InputDouble(14, "DimWidth", "Width", 0.17526)>
    Public DimWidth As InputDouble


    ''' <summary>
    ''' Assembly outputs are filled by EvaluateAssembly, not by ConstructOutputs. Each one is
    ''' created only while its Output is Nothing and is otherwise refreshed in place.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.NotSet)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Port at the +X conduit end. Its location and normal are recomputed from the inputs on each
    ''' evaluation unless the user has taken control of it.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.UserEdit)>
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Port at the −X conduit end, placed like port 1 but with its normal reversed.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.UserEdit)>
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' Port at the centre of the bracket plane, (0, 0, −DimClampHeight) in the equipment frame,
    ''' with its normal along the equipment's Z axis.
    ''' </summary>
    <AssemblyOutput(4, "CablePort3")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.UserEdit)>
    Public CablePort3 As AssemblyOutput


    'Define the aspects
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Turns a translation and three Euler angles in radians into a 4×4 rigid transform. The
    ''' half-angle sines and cosines are combined into a unit quaternion that matches a rotation
    ''' about X first, then Y, then Z, all about fixed axes. The quaternion is then expanded into
    ''' the rotation entries. Entries 0–2, 4–6 and 8–10 receive the rotated local X, Y and Z axes,
    ''' entries 3, 7 and 11 are 0, entries 12–14 take the translation and entry 15 is 1.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        '********************************************************************************
        'Creates a transform based on the input translation and Euler angle rotation
        '********************************************************************************
        'Build a quaternion from euler angles
        Dim sinY_2, cosY_2, sinZ_2, cosZ_2, sinX_2, cosX_2 As Double
        ' Each angle is halved because a quaternion for a turn θ uses sin(θ/2) and cos(θ/2). For
        ' example, a Y angle of −π/2 gives sinY_2 = −0.7071 and cosY_2 = 0.7071.
        sinY_2 = Math.Sin(eulerAngles.Y / 2)
        cosY_2 = Math.Cos(eulerAngles.Y / 2)
        sinZ_2 = Math.Sin(eulerAngles.Z / 2)
        cosZ_2 = Math.Cos(eulerAngles.Z / 2)
        sinX_2 = Math.Sin(eulerAngles.X / 2)
        cosX_2 = Math.Cos(eulerAngles.X / 2)
        ' Shared products are computed once and reused by quaternionX and quaternionW.
        Dim cosYcosZ, sinYsinZ As Double
        cosYcosZ = cosY_2 * cosZ_2
        sinYsinZ = sinY_2 * sinZ_2
        Dim quaternionX, quaternionY, quaternionZ, quaternionW As Double
        ' In the matrix below, quaternionW acts as the scalar part, and quaternionX, quaternionY
        ' and quaternionZ act as the X, Y and Z vector parts. Example: angles (0, 0, 0) give
        ' quaternionW = 1 and the rest 0, which is the identity. Angles (0, 0, π) give quaternionZ
        ' = 1 and the rest 0, which is a half turn about Z.
        quaternionX = sinX_2 * cosYcosZ - cosX_2 * sinYsinZ
        ' quaternionY and quaternionZ write out the same three-factor products in full. Together
        ' the four lines match a rotation about X first, then Y, then Z.
        quaternionY = cosX_2 * sinY_2 * cosZ_2 + sinX_2 * cosY_2 * sinZ_2
        quaternionZ = cosX_2 * cosY_2 * sinZ_2 - sinX_2 * sinY_2 * cosZ_2
        ' For angles (0, −π/2, 0) the X and Z terms vanish, giving quaternionW = 0.7071 and
        ' quaternionY = −0.7071; the lines below trace that case.
        quaternionW = cosX_2 * cosYcosZ + sinX_2 * sinYsinZ

        'Build the transform from the rotation and the translation
        Dim transform As Matrix4X4 = New Matrix4X4()
        ' First row, the rotated local X axis. For (0, −π/2, 0) entries 0–2 come out (0, 0, 1), so
        ' local X points along +Z. This is how the parts below stand their X-direction extrusions
        ' upright.
        transform.SetIndexValue(0, quaternionW * quaternionW + quaternionX * quaternionX - quaternionY * quaternionY - quaternionZ * quaternionZ)
        transform.SetIndexValue(1, 2 * quaternionX * quaternionY + 2 * quaternionW * quaternionZ)
        transform.SetIndexValue(2, 2 * quaternionX * quaternionZ - 2 * quaternionW * quaternionY)
        ' Entries 3, 7 and 11 stay zero and entry 15 is one, so the matrix has no projective part
        ' and only rotates and shifts.
        transform.SetIndexValue(3, 0)

        transform.SetIndexValue(4, 2 * quaternionX * quaternionY - 2 * quaternionW * quaternionZ)
        ' Second row, the rotated local Y axis. For (0, −π/2, 0) it is (0, 1, 0), because a turn
        ' about Y leaves Y unchanged.
        transform.SetIndexValue(5, quaternionW * quaternionW - quaternionX * quaternionX + quaternionY * quaternionY - quaternionZ * quaternionZ)
        transform.SetIndexValue(6, 2 * quaternionY * quaternionZ + 2 * quaternionW * quaternionX)
        transform.SetIndexValue(7, 0)

        ' Third row, the rotated local Z axis. For (0, −π/2, 0) it is (−1, 0, 0). For (0, π, 0),
        ' the angles the body mounts use, entries 0, 5 and 10 come out −1, 1 and −1, so local X
        ' and Z are both reversed.
        transform.SetIndexValue(8, 2 * quaternionX * quaternionZ + 2 * quaternionW * quaternionY)
        transform.SetIndexValue(9, 2 * quaternionY * quaternionZ - 2 * quaternionW * quaternionX)
        transform.SetIndexValue(10, quaternionW * quaternionW - quaternionX * quaternionX - quaternionY * quaternionY + quaternionZ * quaternionZ)
        transform.SetIndexValue(11, 0)

        ' The translation in entries 12–14 is applied after the rotation, so each part turns about
        ' its own origin before it is moved into place.
        transform.SetIndexValue(12, translation.X)
        transform.SetIndexValue(13, translation.Y)
        transform.SetIndexValue(14, translation.Z)

        transform.SetIndexValue(15, 1)

        ' The result is a Matrix4X4 returned as Object; each caller assigns it back to a Matrix4X4
        ' variable.
        Return transform
    End Function

    ''' <summary>
    ''' Draws every shape of the physical aspect and stores it under a fixed name in
    ''' SimplePhysical.Outputs. Each part follows one pattern: compute a local offset and angles,
    ''' build Transform0, premultiply it by its group frame and then by the backing plate frame,
    ''' build the profile or primitive at the origin, apply Transform0 and store the result. A group
    ''' frame must be computed before its parts because they reuse it. Parts whose depth could be
    ''' zero or negative sit in If blocks and are simply left out when the test fails.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' sg is used only for the cylinder and cone primitives; the extruded and revolved
            ' solids are built directly from their profiles.
            Dim sg As SymbolGeometryHelper = New SymbolGeometryHelper()
            ' Transform0 is overwritten for each part. Transform1 to Transform8 each hold one
            ' group frame and are only read after they are set.
            Dim Transform0 As Matrix4X4 = New Matrix4X4() 'Transform of the current output
            Dim Transform1 As Matrix4X4 = New Matrix4X4() 'Backing plate transform
            Dim Transform2 As Matrix4X4 = New Matrix4X4() 'Body mount A
            Dim Transform3 As Matrix4X4 = New Matrix4X4() 'Body mount B
            Dim Transform4 As Matrix4X4 = New Matrix4X4() 'Bracket A
            Dim Transform5 As Matrix4X4 = New Matrix4X4() 'Bracket B
            Dim Transform6 As Matrix4X4 = New Matrix4X4() 'LED height
            Dim Transform7 As Matrix4X4 = New Matrix4X4() 'Top clamp A
            Dim Transform8 As Matrix4X4 = New Matrix4X4() 'Top clamp B
            'Set variables for the construction of data
            Dim ObjGeometry As Geometry3d
            ' A new collection is created for each profile, so no points carry over from one part
            ' to the next.
            Dim ObjPoints As Collection(Of Position)
            Dim bodPos As Vector
            Dim bodOr As Vector

            'Building backing plate
            bodPos = New Vector(0, 0, 0)
            ' Zero offset and zero angles make Transform1 the identity, so premultiplying by it
            ' currently leaves each part where its group frame put it.
            bodOr = New Vector(0, 0, 0)
            ' Changing this offset or these angles moves all the physical shapes together, since
            ' every part is premultiplied by Transform1 last. The cable ports are placed
            ' separately in their Evaluate methods and would not follow.
            Transform1 = GetTransformationMatrix(bodPos, bodOr)

            'Building body mount A
            bodPos = New Vector(DimBMGap2.Value / 2, 0, 0)
            ' Body mount A frame at x = +DimBMGap2/2 (0.263525 by default). The π turn about Y
            ' reverses local X and Z. The lower-clamp nuts, plates, straps and bridge in this
            ' group are therefore modelled with positive z and end up below the clamp centre line.
            bodOr = New Vector(0, Math.PI, 0)
            ' Transform2 is reused by every part of clamp A's lower half, down to bracket bolt A1.
            Transform2 = GetTransformationMatrix(bodPos, bodOr)

            'Bottom Clamp Nut A1
            bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2 + DimBracketThk.Value)
            ' Nut A1 sits at y = √(R² − ClampGap²) + 0.6 × ClampWidth, z = ClampGap/2 +
            ' BracketThk, which is the outer face of plate A1. With the defaults, √(0.000439112 −
            ' 0.0000258064) ≈ 0.02033 plus 0.01524 gives y ≈ 0.03557, and z = 0.00508. The −π/2
            ' turn about Y points local X along +Z, so the nut stands off the plate face.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            ' Group frame times local transform, then backing plate times that. Every part keeps
            ' this operand order, which is what makes a part follow its group when the group
            ' offset or angles change.
            Transform0 = Transform2 * Transform0
            Transform0 = Transform1 * Transform0

            ' Resets the helper's active matrix. The solid below is built without the helper, so
            ' its placement comes only from Transform0.
            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ' Closed hexagon in the local YZ plane with circumradius 0.008. The vertices are (0,
            ' ±0.008) and (±0.0069282, ±0.004), and the first point is repeated to close the
            ' outline.
            ObjPoints.Add(New Position(0, 0, -0.008))
            ' sin 60° × 0.008 ≈ 0.0069282 is half the width across flats, so the nut measures
            ' about 0.01386 across flats and 0.016 across corners.
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, 0, 0.008))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, 0, -0.008))
            ' Extruded 0.005 along local X, which Transform0 turns to the direction set by the
            ' angles. All the larger nuts use this same profile and depth.
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ' Transform0 is applied to the finished solid, so the profile coordinates stay in the
            ' part's own frame and never include group offsets.
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampNutA1") = ObjGeometry

            'Bottom Clamp Nut A2
            bodPos = New Vector(0, -(Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2 + DimBracketThk.Value)
            ' Nut A2 mirrors A1 across y = 0 (y ≈ −0.03557 by default) and sits on plate A2's face
            ' at the same z.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform2 * Transform0
            Transform0 = Transform1 * Transform0

            ' The same reset, profile and depth as nut A1; only the placement above differs.
            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, 0, 0.008))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampNutA2") = ObjGeometry

            'Bottom Clamp Nut A3
            bodPos = New Vector(0, 0, DimClampHeight.Value * 0.8 - DimBracketThk.Value * 1.5)
            ' Nut A3 sits at z = 0.8 × ClampHeight − 1.5 × BracketThk in the mount frame,
            ' 0.0418592 − 0.00381 = 0.0380492 by default. The +π/2 turn about Y sends local X to
            ' −Z, so the nut extends 0.005 toward the clamp centre, and its face at 0.0380492
            ' meets the underside of bridge A5.
            bodOr = New Vector(0, Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform2 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ' The same hexagon shape with circumradius 0.006, about 0.01039 across flats, for the
            ' smaller bridge and bracket nuts.
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, 0, 0.006))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampNutA3") = ObjGeometry

            'Bottom Clamp Nut A4
            bodPos = New Vector(0, 0, DimClampHeight.Value * 0.8 + DimBracketThk.Value / 2)
            ' Nut A4 sits at z = 0.8 × ClampHeight + BracketThk/2 (0.0431292 by default) and
            ' extends 0.005 along +Z in the mount frame. After the mount flip it spans global
            ' −0.8h − 0.5t to −0.8h − 0.5t − 0.005, so its face meets the underside of bracket A's
            ' bridge.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform2 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, 0, 0.006))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampNutA4") = ObjGeometry

            'Bottom Clamp Plate A1
            If DimBracketThk.Value > 0 Then
                ' Plate A1 is built only when BracketThk, its extrusion depth, is positive. Its
                ' position (√(R² − (ClampGap/2)²), ClampGap/2) lies on the pole circle y² + z² =
                ' R² at the height of the clamp split. With the defaults, √(0.000439112 −
                ' 0.0000064516) ≈ 0.0208005 and z = 0.00254.
                bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2), DimClampGap.Value / 2)
                ' (0, −π/2, −π/2) sends local X to +Z, Y to +X and Z to +Y. The tab's length
                ' therefore points outward along +Y, its width runs along X, which is the pole
                ' axis, and the thickness stacks from z = ClampGap/2 away from the split.
                bodOr = New Vector(0, -Math.PI / 2, -Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform2 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ' Tab outline: the full ClampWidth across for the first ClampWidth of length, then
                ' tapering to 0.6 × ClampWidth across at 1.2 × ClampWidth, and closed back to the
                ' start. The defaults give 0.0254 wide, narrowing to 0.01524 at 0.03048.
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ' The depth is exactly BracketThk, so the plate's outer face is at ClampGap/2 +
                ' BracketThk, the z used for nuts A1 and A2.
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateA1") = ObjGeometry
            End If

            'Bottom Clamp Plate A2
            If DimBracketThk.Value > 0 Then
                ' Plate A2 mirrors A1 at negative y. Its +π/2 Z angle sends the profile's length
                ' along −Y, so this tab points away from the pole on the other side.
                bodPos = New Vector(0, -Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2), DimClampGap.Value / 2)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform2 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateA2") = ObjGeometry
            End If

            'Bottom Clamp Plate A3
            If DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5 > 0 Then
                ' Strap A3 is built only when its length L = 0.8 × ClampHeight − R cos φ − 1.5 ×
                ' BracketThk is positive, where φ = π/2 − (70° − 2α) − asin(ClampGap/R)/2 and α =
                ' asin(ClampGap/(2R)). It is centred half a thickness outside the pole point (R
                ' sin φ, R cos φ). With the defaults, α ≈ 0.12151 and φ ≈ 0.46966, which give y ≈
                ' 0.009484 + 0.00127 ≈ 0.010754, z ≈ 0.018686 and L ≈ 0.01936.
                bodPos = New Vector(0, Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2,
                                    Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2))
                ' (0, −π/2, π/2) sends local X to +Z, Y to −X and Z to −Y. The strap is therefore
                ' extruded from z = R cos φ up to 0.8 × ClampHeight − 1.5 × BracketThk, the
                ' underside of bridge A5, and its inner face lies at y = R sin φ.
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform2 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ' The rectangle is centred on the origin, so the strap straddles its position
                ' point by ±ClampWidth/2 along the pole axis and ±BracketThk/2 radially.
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ' The extrusion length repeats the guard's expression. The two must change
                ' together, or a non-positive length could get past the test.
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0),
                                               DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5,
                                               True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateA3") = ObjGeometry
            End If

            'Bottom Clamp Plate A4
            If DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5 > 0 Then
                ' Strap A4 mirrors A3 at y = −(R sin φ + BracketThk/2). It uses A3's angles,
                ' because the centred rectangle is symmetric under the mirror.
                bodPos = New Vector(0, -(Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2),
                                    Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2))
                ' The extrusion again runs along +Z from z = R cos φ, so A3 and A4 both end at the
                ' plane of bridge A5's underside.
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform2 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0),
                                               DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5,
                                               True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateA4") = ObjGeometry
            End If

            'Bottom Clamp Plate A5
            If DimBracketThk.Value + (Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) * 2 > 0 Then
                ' Bridge A5 is built only when its length 2 × (R sin φ + BracketThk/2) +
                ' BracketThk is positive. That length is the distance between the outer faces of
                ' straps A4 and A3: about 2 × 0.010754 + 0.00254 ≈ 0.02405 with the defaults. The
                ' bridge starts at the outer face of A4, y = −(R sin φ + BracketThk), at z = 0.8 ×
                ' ClampHeight − BracketThk.
                bodPos = New Vector(0, -(Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) - DimBracketThk.Value / 2,
                                    DimClampHeight.Value * 0.8 - DimBracketThk.Value)
                ' π about Z, halved, sends local X to +Y, so the bridge is extruded across from
                ' the A4 side to the A3 side. Local Z stays Z, so the ±BracketThk/2 rectangle
                ' spans 0.8h − 1.5t to 0.8h − 0.5t and its underside meets the tops of A3, A4 and
                ' nut A3.
                bodOr = New Vector(0, 0, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform2 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ' This is the same length expression as the guard, so the bridge ends exactly at
                ' A3's outer face.
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0),
                                               DimBracketThk.Value + (Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) * 2,
                                               True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateA5") = ObjGeometry
            End If

            'Bottom Clamp Torus A1
            bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2),
                                DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            ' Ring A1's frame origin is (R + BracketThk/2) × (cos α, sin α), which is the plate
            ' contact point moved half a thickness further out along the same radius; the defaults
            ' give about (0.022061, 0.002694). The angles map the local revolution axis onto the
            ' pole axis X and the local Y offset onto the radius back toward the centre, so the
            ' ring is concentric with the pole.
            bodOr = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), Math.PI / 2)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform2 * Transform0
            Transform0 = Transform1 * Transform0

            ' The helper reset has no effect on this ring, which is built directly and placed only
            ' by Transform0.
            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)
            ' The rectangle is BracketThk wide radially and ClampWidth along the axis, matching
            ' the cross-section of the straps and plates it joins.
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ' The profile is revolved about local Z through (0, R + BracketThk/2, 0), so the
            ' ring's inner radius equals the pole radius R. The sweep of 70° − 2α is about 0.97871
            ' rad (56.08°) with the defaults.
            ObjGeometry = New Revolution3d(New LineString3d(ObjPoints), New Vector(0, 0, 1),
                                           New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0),
                                           70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2,
                                           True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampTorusA1") = ObjGeometry

            'Bottom Clamp Torus A2
            bodPos = New Vector(0, -(Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2)),
                                DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            ' Ring A2 mirrors A1: its −π/2 Z angle moves the start to −y and reverses the
            ' revolution axis to −X, so the same sweep runs as the mirror image.
            bodOr = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), -Math.PI / 2)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform2 * Transform0
            Transform0 = Transform1 * Transform0

            ' The profile and sweep are the same as ring A1's; only the frame differs.
            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjGeometry = New Revolution3d(New LineString3d(ObjPoints), New Vector(0, 0, 1),
                                           New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0),
                                           70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2,
                                           True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampTorusA2") = ObjGeometry

            'Bracket Bolt A1
            bodPos = New Vector(0, 0, DimClampHeight.Value * 0.8 + DimBracketThk.Value / 2 + 0.005)
            ' Bracket bolt A1 starts at z = 0.8 × ClampHeight + BracketThk/2 + 0.005 in the mount
            ' frame, the far face of nut A4, and turns local X to +Z.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform2 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ' Built through the helper with fixed sizes 0.003 and 0.003 that do not depend on any
            ' input; Transform0 alone then places it.
            ObjGeometry = sg.CreateCylinder(OccurrenceConnection, 0.003, 0.003)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BracketBoltA1") = ObjGeometry

            'Building body mount B
            bodPos = New Vector(-DimBMGap2.Value / 2, 0, 0)
            ' Body mount B frame at x = −DimBMGap2/2, with the same π turn about Y as mount A.
            ' Each B part below repeats its A counterpart inside this frame.
            bodOr = New Vector(0, Math.PI, 0)
            Transform3 = GetTransformationMatrix(bodPos, bodOr)

            'Bottom Clamp Nut B1
            bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2 + DimBracketThk.Value)
            ' Nut B1 is placed like A1 at y ≈ 0.03557 and z = 0.00508 by default, on plate B1's
            ' outer face, standing off along +Z.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            ' Transform3 takes the place of Transform2; the backing plate is still applied last.
            Transform0 = Transform3 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, 0, 0.008))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampNutB1") = ObjGeometry

            'Bottom Clamp Nut B2
            bodPos = New Vector(0, -(Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2 + DimBracketThk.Value)
            ' Nut B2 mirrors B1 at negative y on plate B2.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform3 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, 0, 0.008))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampNutB2") = ObjGeometry

            'Bottom Clamp Nut B3
            bodPos = New Vector(0, 0, DimClampHeight.Value * 0.8 - DimBracketThk.Value * 1.5)
            ' Nut B3 at z = 0.8 × ClampHeight − 1.5 × BracketThk, turned toward the clamp centre,
            ' meets the underside of bridge B5 as A3 does.
            bodOr = New Vector(0, Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform3 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, 0, 0.006))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampNutB3") = ObjGeometry

            'Bottom Clamp Nut B4
            bodPos = New Vector(0, 0, DimClampHeight.Value * 0.8 + DimBracketThk.Value / 2)
            ' Nut B4 at 0.8 × ClampHeight + BracketThk/2 meets the underside of bracket B's bridge
            ' after the mount flip.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform3 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, 0, 0.006))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampNutB4") = ObjGeometry

            'Bottom Clamp Plate B1
            If DimBracketThk.Value > 0 Then
                ' Plate B1 is at the pole contact point (√(R² − (ClampGap/2)²), ClampGap/2) and is
                ' built only when BracketThk is positive.
                bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2), DimClampGap.Value / 2)
                bodOr = New Vector(0, -Math.PI / 2, -Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform3 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateB1") = ObjGeometry
            End If

            'Bottom Clamp Plate B2
            If DimBracketThk.Value > 0 Then
                ' Plate B2 is the −y mirror of B1; the opposite Z angle turns the tab outward on
                ' that side.
                bodPos = New Vector(0, -Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2), DimClampGap.Value / 2)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform3 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateB2") = ObjGeometry
            End If

            'Bottom Clamp Plate B3
            If DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5 > 0 Then
                ' Strap B3 uses the same guard, position and length expressions as A3, only in
                ' mount B's frame. Keeping all three copies in step is needed for the strap to
                ' reach the bridge.
                bodPos = New Vector(0, Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2,
                                    Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2))
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform3 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0),
                                               DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5,
                                               True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateB3") = ObjGeometry
            End If

            'Bottom Clamp Plate B4
            If DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5 > 0 Then
                ' Strap B4 mirrors B3 across y = 0 with the same angles.
                bodPos = New Vector(0, -(Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2),
                                    Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2))
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform3 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0),
                                               DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5,
                                               True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateB4") = ObjGeometry
            End If

            'Bottom Clamp Plate B5
            If DimBracketThk.Value + (Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) * 2 > 0 Then
                ' Bridge B5 spans from B4's outer face to B3's outer face at z = 0.8 × ClampHeight
                ' − BracketThk, as bridge A5 does.
                bodPos = New Vector(0, -(Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) - DimBracketThk.Value / 2,
                                    DimClampHeight.Value * 0.8 - DimBracketThk.Value)
                bodOr = New Vector(0, 0, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform3 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0),
                                               DimBracketThk.Value + (Math.Sin(Math.PI / 2 - (70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) * 2,
                                               True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BotClampPlateB5") = ObjGeometry
            End If

            'Bottom Clamp Torus B1
            bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2),
                                DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            ' Ring B1 frame: on the circle of radius R + BracketThk/2 at angle α, with its
            ' revolution axis on the pole axis.
            bodOr = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), Math.PI / 2)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform3 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ' The sweep of 70° − 2α is the same as ring A1's; the ring's inner radius is again the
            ' pole radius.
            ObjGeometry = New Revolution3d(New LineString3d(ObjPoints), New Vector(0, 0, 1),
                                           New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0),
                                           70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2,
                                           True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampTorusB1") = ObjGeometry

            'Bottom Clamp Torus B2
            bodPos = New Vector(0, -(Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2)),
                                DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            ' Ring B2 mirrors B1 through its −π/2 Z angle, which also reverses the revolution
            ' axis.
            bodOr = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), -Math.PI / 2)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform3 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjGeometry = New Revolution3d(New LineString3d(ObjPoints), New Vector(0, 0, 1),
                                           New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0),
                                           70 * Math.PI / 180 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2,
                                           True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BotClampTorusB2") = ObjGeometry

            'Bracket Bolt B1
            bodPos = New Vector(0, 0, DimClampHeight.Value * 0.8 + DimBracketThk.Value / 2 + 0.005)
            ' Bracket bolt B1 starts on the far face of nut B4, as A1 does on nut A4.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform3 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjGeometry = sg.CreateCylinder(OccurrenceConnection, 0.003, 0.003)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BracketBoltB1") = ObjGeometry

            'Building bracket A
            bodPos = New Vector(DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            ' Bracket A frame at (DimBMGap2/2, 0, −DimClampHeight) with no rotation. Its parts are
            ' modelled upward from z = 0, so they fill the space between this plane and the
            ' flipped lower clamp.
            bodOr = New Vector(0, 0, 0)
            Transform4 = GetTransformationMatrix(bodPos, bodOr)

            'Bracket Nut A1
            bodPos = New Vector(0, DimBMGap1.Value / 2, DimBracketThk.Value)
            ' Bracket nut A1 sits at y = DimBMGap1/2 (0.0254 by default) on top of bracket plate
            ' A1 at z = BracketThk, and stands off along +Z.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform4 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, 0, 0.006))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BracketNutA1") = ObjGeometry

            'Bracket Nut A2
            bodPos = New Vector(0, -DimBMGap1.Value / 2, DimBracketThk.Value)
            ' Bracket nut A2 mirrors A1 at y = −DimBMGap1/2.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform4 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, 0, 0.006))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BracketNutA2") = ObjGeometry

            'Bracket Plate A1
            If DimBracketThk.Value > 0 Then
                ' Bracket plate A1 starts at y = 0.25 × DimBMGap1 (0.0127). With the same angles
                ' as the clamp plates, its tab runs outward along +Y and its thickness runs from z
                ' = 0 to BracketThk, and it is built only when that thickness is positive.
                bodPos = New Vector(0, DimBMGap1.Value * 0.25, 0)
                bodOr = New Vector(0, -Math.PI / 2, -Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform4 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ' The outline is ClampWidth across for 0.3 × DimBMGap1 of length (0.01524),
                ' tapering to 0.6 × ClampWidth at 0.4 × DimBMGap1 (0.02032). Nut A1, 0.0127 out
                ' from the tab root, therefore lands on the tab.
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateA1") = ObjGeometry
            End If

            'Bracket Plate A2
            If DimBracketThk.Value > 0 Then
                ' Bracket plate A2 mirrors A1; its +π/2 Z angle points the tab along −Y.
                bodPos = New Vector(0, -DimBMGap1.Value * 0.25, 0)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform4 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateA2") = ObjGeometry
            End If

            'Bracket Plate A3
            If -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2 > 0 Then
                ' Upright A3 is built only when 0.2 × ClampHeight − 1.5 × BracketThk is positive
                ' (0.0066548 by default). It stands at the inner end of tab A1, from y = 0.25 ×
                ' DimBMGap1 to one thickness beyond, and rises along +Z from z = BracketThk.
                bodPos = New Vector(0, DimBMGap1.Value * 0.25 + DimBracketThk.Value / 2, DimBracketThk.Value)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform4 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ' The upright therefore ends at z = 0.2 × ClampHeight − 0.5 × BracketThk, the
                ' underside of bridge A5.
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateA3") = ObjGeometry
            End If

            'Bracket Plate A4
            If -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2 > 0 Then
                ' Upright A4 mirrors A3 at the inner end of tab A2, on the −y side.
                bodPos = New Vector(0, -DimBMGap1.Value * 0.25 - DimBracketThk.Value / 2, DimBracketThk.Value)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform4 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateA4") = ObjGeometry
            End If

            'Bracket Plate A5
            If DimBMGap1.Value * 0.5 + DimBracketThk.Value * 2 > 0 Then
                ' Bridge A5 is built only when 0.5 × DimBMGap1 + 2 × BracketThk is positive
                ' (0.03048 by default). It starts at the outer face of upright A4 at z = 0.2 ×
                ' ClampHeight; the π/2 Z turn extrudes it along +Y to A3's outer face.
                bodPos = New Vector(0, -DimBMGap1.Value * 0.25 - DimBracketThk.Value, DimClampHeight.Value * 0.2)
                bodOr = New Vector(0, 0, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform4 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ' Its ±BracketThk/2 rectangle spans z = 0.2h ± 0.5t, which is global −0.8h ± 0.5t.
                ' The top face touches mount A's bridge underside and the bottom face touches nut
                ' A4.
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBMGap1.Value * 0.5 + DimBracketThk.Value * 2, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateA5") = ObjGeometry
            End If

            'Building bracket B
            bodPos = New Vector(-DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            ' Bracket B frame at (−DimBMGap2/2, 0, −DimClampHeight); its parts repeat bracket A's
            ' inside it.
            bodOr = New Vector(0, 0, 0)
            Transform5 = GetTransformationMatrix(bodPos, bodOr)

            'Bracket Nut B1
            bodPos = New Vector(0, DimBMGap1.Value / 2, DimBracketThk.Value)
            ' Bracket nut B1 at y = +DimBMGap1/2 on tab B1's top face.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform5 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, 0, 0.006))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BracketNutB1") = ObjGeometry

            'Bracket Nut B2
            bodPos = New Vector(0, -DimBMGap1.Value / 2, DimBracketThk.Value)
            ' Bracket nut B2 at y = −DimBMGap1/2 on tab B2's top face.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform5 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, 0, 0.006))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, 0.003))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.006, -0.003))
            ObjPoints.Add(New Position(0, 0, -0.006))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("BracketNutB2") = ObjGeometry

            'Bracket Plate B1
            If DimBracketThk.Value > 0 Then
                ' Bracket plate B1 starts at the tab root y = 0.25 × DimBMGap1 and is built only
                ' when BracketThk is positive.
                bodPos = New Vector(0, DimBMGap1.Value * 0.25, 0)
                bodOr = New Vector(0, -Math.PI / 2, -Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform5 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateB1") = ObjGeometry
            End If

            'Bracket Plate B2
            If DimBracketThk.Value > 0 Then
                ' Bracket plate B2 is the −y mirror of B1.
                bodPos = New Vector(0, -DimBMGap1.Value * 0.25, 0)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform5 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateB2") = ObjGeometry
            End If

            'Bracket Plate B3
            If -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2 > 0 Then
                ' Upright B3 uses the same guard and length, 0.2 × ClampHeight − 1.5 × BracketThk,
                ' as A3.
                bodPos = New Vector(0, DimBMGap1.Value * 0.25 + DimBracketThk.Value / 2, DimBracketThk.Value)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform5 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateB3") = ObjGeometry
            End If

            'Bracket Plate B4
            If -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2 > 0 Then
                ' Upright B4 mirrors B3 on the −y side.
                bodPos = New Vector(0, -DimBMGap1.Value * 0.25 - DimBracketThk.Value / 2, DimBracketThk.Value)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform5 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateB4") = ObjGeometry
            End If

            'Bracket Plate B5
            If DimBMGap1.Value * 0.5 + DimBracketThk.Value * 2 > 0 Then
                ' Bridge B5 spans both uprights' outer faces at z = 0.2 × ClampHeight and sits
                ' between mount B's bridge and nut B4.
                bodPos = New Vector(0, -DimBMGap1.Value * 0.25 - DimBracketThk.Value, DimClampHeight.Value * 0.2)
                bodOr = New Vector(0, 0, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform5 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBMGap1.Value * 0.5 + DimBracketThk.Value * 2, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("BracketPlateB5") = ObjGeometry
            End If

            'Building LED height
            bodPos = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - DimClampHeight.Value)
            ' Frame for the body stack and conduit cones at z = −(DimHeight − DimCPHeight) −
            ' DimClampHeight, −0.080772 by default, with no rotation or X/Y offset. Cable ports 1
            ' and 2 use the same z.
            bodOr = New Vector(0, 0, 0)
            Transform6 = GetTransformationMatrix(bodPos, bodOr)

            'LED Body 1
            If DimHeight.Value * 0.4 > 0 Then
                ' Body 1 is built only when its depth, 0.4 × DimHeight, is positive. At local z =
                ' DimHeight − DimCPHeight its top face lands at global −DimClampHeight, the
                ' bracket plane. The +π/2 turn about Y sends local X to −Z, so it grows downward,
                ' to −0.0972312 by default.
                bodPos = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value)
                bodOr = New Vector(0, Math.PI / 2, 0)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform6 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ' Box outline: ±0.8 × DimBMGap1 in Y (±0.04064) and ±0.55 × DimBMGap2 in local Z,
                ' which the rotation turns into X (±0.2898775).
                ObjPoints.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                ObjPoints.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                ObjPoints.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, DimBMGap2.Value * 1.1 / 2, False))
                ObjPoints.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, DimBMGap2.Value * 1.1 / 2, False))
                ObjPoints.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimHeight.Value * 0.4, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("LEDBody1") = ObjGeometry
            End If

            'LED Body 2
            If DimHeight.Value * 0.3 > 0 Then
                ' Body 2's top at local z = 0.6 × DimHeight − DimCPHeight is global
                ' −DimClampHeight − 0.4 × DimHeight, exactly Body 1's bottom. It grows 0.3 ×
                ' DimHeight further down, to −0.1309116 by default.
                bodPos = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value * 0.6)
                bodOr = New Vector(0, Math.PI / 2, 0)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform6 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ' ±DimWidth/2 in Y (±0.08763) and ±0.565 × DimBMGap2 along X (±0.2977833),
                ' slightly longer than Body 1's ±0.55 × DimBMGap2.
                ObjPoints.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                ObjPoints.Add(New Position(0, DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                ObjPoints.Add(New Position(0, DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                ObjPoints.Add(New Position(0, -DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                ObjPoints.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimHeight.Value * 0.3, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("LEDBody2") = ObjGeometry
            End If

            'LED Cover 1
            If DimHeight.Value * 0.1 > 0 Then
                ' Cover 1 is built only when 0.1 × DimHeight is positive. Its base at global
                ' −DimClampHeight − 0.8 × DimHeight grows upward, because −π/2 about Y sends local
                ' X to +Z, so its top meets Body 2's bottom.
                bodPos = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value * 0.2)
                bodOr = New Vector(0, -Math.PI / 2, 0)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform6 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ' ±DimLEDWidth/2 in Y and ±DimLEDLength/2 in local Z; the −π/2 turn maps local Z
                ' onto −X, and the symmetric outline hides the sign.
                ObjPoints.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                ObjPoints.Add(New Position(0, DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                ObjPoints.Add(New Position(0, DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                ObjPoints.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimHeight.Value * 0.1, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("LEDCover1") = ObjGeometry
            End If

            'LED Cover 2
            bodPos = New Vector(0, -DimHeight.Value * 0.1, -DimCPHeight.Value + DimHeight.Value * 0.2)
            ' Cover 2 is at the same z as Cover 1's base. It is shifted −0.1 × DimHeight in Y to
            ' cancel the revolution centre's +0.1 × DimHeight, so its axis passes through y = 0;
            ' +π/2 about Y lays the local Z axis along global X.
            bodOr = New Vector(0, Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform6 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)
            ' The rectangle runs from −0.1 × DimHeight to +0.1 × DimHeight in Y and ±0.4 ×
            ' DimLEDLength along the axis. Its +Y edge lies on the revolution axis, so the π sweep
            ' makes a half cylinder of radius 0.2 × DimHeight (0.0224536) and length 0.8 ×
            ' DimLEDLength (0.48768).
            ObjPoints.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
            ObjPoints.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, DimLEDLength.Value * 0.8 / 2))
            ObjPoints.Add(New Position(0, DimHeight.Value * 0.2 / 2, DimLEDLength.Value * 0.8 / 2))
            ObjPoints.Add(New Position(0, DimHeight.Value * 0.2 / 2, -(DimLEDLength.Value * 0.8) / 2))
            ObjPoints.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
            ObjGeometry = New Revolution3d(New LineString3d(ObjPoints), New Vector(0, 0, 1),
                                           New Position(0, DimHeight.Value * 0.1, 0),
                                           Math.PI,
                                           True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("LEDCover2") = ObjGeometry

            'Conduit ports

            'Building Port1
            bodPos = New Vector(DimLength.Value / 2, 0, 0)
            ' Port1 cone at x = +DimLength/2 in the LED height frame, the same point cable port 1
            ' is given. π about Z turns it half a turn relative to Port2's cone, which uses zero
            ' angles at the other end.
            bodOr = New Vector(0, 0, Math.PI)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform6 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ' Both radii-like sizes scale with DimBMGap1 (0.0127 and 0.01524 by default). The
            ' third size, (DimLength − 1.1 × DimBMGap2)/2, is the X gap between Body 1's end face
            ' and the port point, 0.0395605 by default; a DimLength below 1.1 × DimBMGap2 makes it
            ' negative.
            ObjGeometry = sg.CreateEccentricCone(OccurrenceConnection, DimBMGap1.Value * 0.5 / 2,
                                                 DimBMGap1.Value * 0.6 / 2,
                                                 (DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("Port1") = ObjGeometry

            'Building Port2
            bodPos = New Vector(-DimLength.Value / 2, 0, 0)
            ' Port2 cone at x = −DimLength/2 with zero angles, matching cable port 2's point.
            bodOr = New Vector(0, 0, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform6 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ' The sizes are identical to Port1's, so the two cones differ only in placement.
            ObjGeometry = sg.CreateEccentricCone(OccurrenceConnection, DimBMGap1.Value * 0.5 / 2,
                                                 DimBMGap1.Value * 0.6 / 2,
                                                 (DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("Port2") = ObjGeometry

            'Top clamp A
            bodPos = New Vector(DimBMGap2.Value / 2, 0, 0)
            ' Top clamp A frame at (DimBMGap2/2, 0, 0) with no flip. Its parts sit on the +z side
            ' of the split, facing the lower clamp built under Transform2 at the same X.
            bodOr = New Vector(0, 0, 0)
            Transform7 = GetTransformationMatrix(bodPos, bodOr)

            'Top clamp Bolt A1
            If DimClampGap.Value + DimBracketThk.Value + 0.008 > 0 Then
                ' Bolt A1 is at the same y as top nut A1 and bottom nut A1, since the mount flip
                ' keeps y, and starts at the split plane z = ClampGap/2. The guard ClampGap +
                ' BracketThk + 0.008 > 0 holds for any non-negative gap and thickness.
                bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2)
                bodOr = New Vector(0, Math.PI / 2, 0)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform7 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ' Length ClampGap + BracketThk + 0.008, 0.01562 by default, with the fixed 0.003
                ' size used by every bolt here.
                ObjGeometry = sg.CreateCylinder(OccurrenceConnection, 0.003, DimClampGap.Value + DimBracketThk.Value + 0.008)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("TopClampBoltA1") = ObjGeometry
            End If

            'Top clamp Bolt A2
            If DimClampGap.Value + DimBracketThk.Value + 0.008 > 0 Then
                ' Bolt A2 mirrors A1 at negative y.
                bodPos = New Vector(0, -(Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2)
                bodOr = New Vector(0, Math.PI / 2, 0)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform7 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjGeometry = sg.CreateCylinder(OccurrenceConnection, 0.003, DimClampGap.Value + DimBracketThk.Value + 0.008)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("TopClampBoltA2") = ObjGeometry
            End If

            'Top clamp nut A1
            bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2 + DimBracketThk.Value)
            ' Top nut A1 at z = ClampGap/2 + BracketThk, the outer face of top plate A1, standing
            ' off along +Z, directly above bottom nut A1.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform7 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, 0, 0.008))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("TopClampNutA1") = ObjGeometry

            'Top clamp nut A2
            bodPos = New Vector(0, -(Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2 + DimBracketThk.Value)
            ' Top nut A2 mirrors A1 on top plate A2.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform7 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, 0, 0.008))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("TopClampNutA2") = ObjGeometry

            'Top clamp plate A1
            If DimBracketThk.Value > 0 Then
                ' Top plate A1 is at the pole contact point, mirroring bottom plate A1 across the
                ' split. Its thickness runs from z = ClampGap/2 upward, and it is built only when
                ' BracketThk is positive.
                bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2), DimClampGap.Value / 2)
                bodOr = New Vector(0, -Math.PI / 2, -Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform7 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("TopClampPlateA1") = ObjGeometry
            End If

            'Top clamp plate A2
            If DimBracketThk.Value > 0 Then
                ' Top plate A2 is the −y mirror, its tab turned outward by the +π/2 Z angle.
                bodPos = New Vector(0, -Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2), DimClampGap.Value / 2)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform7 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("TopClampPlateA2") = ObjGeometry
            End If

            'Top clamp Torus A1
            bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2),
                                DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            ' A single top ring starts at the same radius-and-angle point as the bottom rings,
            ' with its revolution axis mapped onto the pole axis X.
            bodOr = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), Math.PI / 2)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform7 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ' The sweep π − 2α (about 2.89857 rad, 166.08° by default) equals the arc between the
            ' two top plate contact points, at angles α and π − α on the pole circle.
            ObjGeometry = New Revolution3d(New LineString3d(ObjPoints), New Vector(0, 0, 1),
                                           New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0),
                                           Math.PI - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2,
                                           True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("TopClampTorusA1") = ObjGeometry

            'Top clamp B
            bodPos = New Vector(-DimBMGap2.Value / 2, 0, 0)
            ' Top clamp B frame at (−DimBMGap2/2, 0, 0), unflipped, over mount B's lower clamp.
            bodOr = New Vector(0, 0, 0)
            Transform8 = GetTransformationMatrix(bodPos, bodOr)

            'Top clamp Bolt B1
            If DimClampGap.Value + DimBracketThk.Value + 0.008 > 0 Then
                ' Bolt B1 lines up with top nut B1 and bottom nut B1 at the same y, starting at
                ' the split plane.
                bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2)
                bodOr = New Vector(0, Math.PI / 2, 0)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform8 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjGeometry = sg.CreateCylinder(OccurrenceConnection, 0.003, DimClampGap.Value + DimBracketThk.Value + 0.008)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("TopClampBoltB1") = ObjGeometry
            End If

            'Top clamp Bolt B2
            If DimClampGap.Value + DimBracketThk.Value + 0.008 > 0 Then
                ' Bolt B2 mirrors B1 at negative y.
                bodPos = New Vector(0, -(Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2)
                bodOr = New Vector(0, Math.PI / 2, 0)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform8 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjGeometry = sg.CreateCylinder(OccurrenceConnection, 0.003, DimClampGap.Value + DimBracketThk.Value + 0.008)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("TopClampBoltB2") = ObjGeometry
            End If

            'Top clamp nut B1
            bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2 + DimBracketThk.Value)
            ' Top nut B1 on top plate B1's outer face at z = ClampGap/2 + BracketThk.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform8 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, 0, 0.008))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("TopClampNutB1") = ObjGeometry

            'Top clamp nut B2
            bodPos = New Vector(0, -(Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - DimClampGap.Value ^ 2) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2 + DimBracketThk.Value)
            ' Top nut B2 on top plate B2's outer face.
            bodOr = New Vector(0, -Math.PI / 2, 0)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform8 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)()
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, 0, 0.008))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            ObjPoints.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            ObjPoints.Add(New Position(0, 0, -0.008))
            ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), 0.005, True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("TopClampNutB2") = ObjGeometry

            'Top clamp plate B1
            If DimBracketThk.Value > 0 Then
                ' Top plate B1 is at the pole contact point and skipped when BracketThk is not
                ' positive.
                bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2), DimClampGap.Value / 2)
                bodOr = New Vector(0, -Math.PI / 2, -Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform8 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("TopClampPlateB1") = ObjGeometry
            End If

            'Top clamp plate B2
            If DimBracketThk.Value > 0 Then
                ' Top plate B2 is the −y mirror of B1.
                bodPos = New Vector(0, -Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2), DimClampGap.Value / 2)
                bodOr = New Vector(0, -Math.PI / 2, Math.PI / 2)
                Transform0 = GetTransformationMatrix(bodPos, bodOr)
                Transform0 = Transform8 * Transform0
                Transform0 = Transform1 * Transform0

                sg.SetActiveMatrix(New Matrix4X4())
                ObjPoints = New Collection(Of Position)
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                ObjPoints.Add(New Position(0, DimClampWidth.Value / 2, 0))
                ObjGeometry = New Projection3d(New LineString3d(ObjPoints), New Vector(1, 0, 0), DimBracketThk.Value, True)
                ObjGeometry.Transform(Transform0)
                SimplePhysical.Outputs("TopClampPlateB2") = ObjGeometry
            End If

            'Top clamp Torus B1
            bodPos = New Vector(0, Math.Sqrt((DimPoleDiameter.Value / 2) ^ 2 - (DimClampGap.Value / 2) ^ 2) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2),
                                DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            ' Top ring B1 frame at radius R + BracketThk/2 and angle α, concentric with the pole.
            bodOr = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), Math.PI / 2)
            Transform0 = GetTransformationMatrix(bodPos, bodOr)
            Transform0 = Transform8 * Transform0
            Transform0 = Transform1 * Transform0

            sg.SetActiveMatrix(New Matrix4X4())
            ObjPoints = New Collection(Of Position)
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ObjPoints.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            ' Sweep π − 2α, the same as top ring A1's.
            ObjGeometry = New Revolution3d(New LineString3d(ObjPoints), New Vector(0, 0, 1),
                                           New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0),
                                           Math.PI - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2,
                                           True)
            ObjGeometry.Transform(Transform0)
            SimplePhysical.Outputs("TopClampTorusB1") = ObjGeometry

        Catch ex As Exception
            ' Rethrows with the original stack, so a bad input that makes a constructor or
            ' Transform fail reaches the caller unchanged.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Creates or refreshes the assembly outputs: the datum point, then cable ports 1 to 3, then
    ''' the weight and CG call. The cast of Occurrence to Equipment into _equipment comes first
    ''' because every port method reads _equipment.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' For each output, one deleted by the user is skipped and never recreated here. A missing
        ' one is created. An existing one is re-evaluated unless the user controls its behaviour.
        Try
            'Get the Occurrence object, connects the part to the symbol.
            _equipment = CType(Occurrence, Equipment)

            'Evaluation of Datum PoInt1 that serves as Assembly Connection - This port CanBe deleted indepdendently by users
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' On the first evaluation Output is Nothing, so the datum shape is created and
                ' positioned in one step.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        ' After this branch CanDeleteIndependently is set from the same
                        ' IsBehaviorControlledByUser test, so the output is independently
                        ' deletable only while the user controls it.
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If

                'Check if user created ports can be deleted independently
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)

            End If

            'Evaluation of port Port1 - This port CanBe deleted indepdendently by users
            If Not CablePort1.HasBeenDeletedByUser Then
                ' Same create-or-refresh pattern as the datum point; the create path runs
                ' EvaluateCablePort1 itself, so a new port is placed at once.
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If

                'Check if user created ports can be deleted independently
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)

            End If

            'Evaluation of port Port2 - This port CanBe deleted indepdendently by users
            If Not CablePort2.HasBeenDeletedByUser Then
                ' Port 2 follows the same pattern, with its own create and evaluate pair.
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                Else
                    If Not IsBehaviorControlledByUser(CablePort2.Output) Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If

                'Check if user created ports can be deleted independently
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)

            End If
            'Evaluation of port Port3 - This port CanBe deleted indepdendently by users
            If Not CablePort3.HasBeenDeletedByUser Then
                ' Port 3 follows the same pattern; its position depends only on DimClampHeight.
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                Else
                    If Not IsBehaviorControlledByUser(CablePort3.Output) Then
                        EvaluateCablePort3(CablePort3.Output)
                    End If
                End If

                'Check if user created ports can be deleted independently
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)

            End If
            ' Evaluating Weight and CG
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            ' Rethrows unchanged, including a failed cast of Occurrence to Equipment.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' This method creates the port Port1 and associates it with the output
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' Needs _equipment, set at the start of EvaluateAssembly. The port is built from the
        ' equipment's part number, port index 1 and the owning equipment.
        Dim oCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        oCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim oCablePortBo As BusinessObject = oCablePort
        ' Placed by the same routine used on re-evaluation, so creation and refresh give the same
        ' position and normal.
        EvaluateCablePort1(oCablePortBo)
        Return oCablePortBo
    End Function
    ''' <summary>
    ''' This method recomputes the 'port' and updates the values appropriately.
    ''' </summary>
    ''' <param name="businessObject">business object </param>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)

        ' Placement is along the equipment coordinate system; the location and normal below are
        ' derived through _equipment.Matrix.
        port.PortConstraint.PortPlacementType = PortPlacementType.AlongEquipmentCoordinateSystem

        Dim portPos As Vector
        Dim portOr As Vector
        ' (DimLength/2, 0, −(DimHeight − DimCPHeight) − DimClampHeight) is the LED height frame
        ' origin moved to the +X conduit end, where the Port1 cone is drawn; (0.329438, 0,
        ' −0.080772) by default.
        portPos = New Vector(DimLength.Value / 2, 0, -(DimHeight.Value - DimCPHeight.Value) -
                             DimClampHeight.Value)
        ' Zero angles, so the normal becomes the equipment's own X axis.
        portOr = New Vector(0, 0, 0)
        Dim Transform1 As Matrix4X4
        Transform1 = GetTransformationMatrix(portPos, portOr)

        ' Equipment matrix times the local transform, the same parent-before-child order as the
        ' shapes. Origin gives the port point and XAxis the normal.
        Dim output As Matrix4X4 = _equipment.Matrix * Transform1
        port.Location = output.Origin
        port.NormalVector = output.XAxis
    End Sub
    ''' <summary>
    ''' This method creates the port Port2 and associates it with the output
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        ' Same as port 1 with index 2; _equipment must already be set.
        Dim oCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)

        oCablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim oCablePortBo As BusinessObject = oCablePort
        EvaluateCablePort2(oCablePortBo)
        Return oCablePortBo
    End Function
    ''' <summary>
    ''' This method recomputes the 'port' and updates the values appropriately.
    ''' </summary>
    ''' <param name="businessObject">business object </param>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = PortPlacementType.AlongEquipmentCoordinateSystem

        Dim portPos As Vector
        Dim portOr As Vector
        ' Mirror of port 1 at x = −DimLength/2 (−0.329438 by default), at the same z.
        portPos = New Vector(-DimLength.Value / 2, 0, -(DimHeight.Value - DimCPHeight.Value) -
                             DimClampHeight.Value)
        ' π about Z reverses local X, so the normal read from XAxis is the equipment's −X.
        portOr = New Vector(0, 0, Math.PI)
        Dim Transform2 As Matrix4X4
        Transform2 = GetTransformationMatrix(portPos, portOr)

        Dim output As Matrix4X4 = _equipment.Matrix * Transform2
        port.Location = output.Origin
        port.NormalVector = output.XAxis
    End Sub
    ''' <summary>
    ''' This method creates the port Port3 and associates it with the output
    ''' </summary>
    Private Function CreateCablePort3() As BusinessObject
        ' Same as port 1 with index 3.
        Dim oCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)

        oCablePort.PortConstraint.ReferenceGeometry = CablePort3.Output
        Dim oCablePortBo As BusinessObject = oCablePort
        EvaluateCablePort3(oCablePortBo)
        Return oCablePortBo
    End Function
    ''' <summary>
    ''' This method recomputes the 'port' and updates the values appropriately.
    ''' </summary>
    ''' <param name="businessObject">business object </param>
    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = PortPlacementType.AlongEquipmentCoordinateSystem

        Dim portPos As Vector
        Dim portOr As Vector
        ' Centre of the bracket plane, below the clamp centre line: (0, 0, −0.052324) by default,
        ' the z of the bracket frames.
        portPos = New Vector(0, 0, -DimClampHeight.Value)
        ' −π/2 about Y turns local X to +Z, so the XAxis read below, and thus the normal, is the
        ' equipment's Z axis.
        portOr = New Vector(0, -Math.PI / 2, 0)
        Dim Transform3 As Matrix4X4
        Transform3 = GetTransformationMatrix(portPos, portOr)

        ' Same composition as ports 1 and 2: equipment matrix times local transform.
        Dim output As Matrix4X4 = _equipment.Matrix * Transform3
        port.Location = output.Origin
        port.NormalVector = output.XAxis
    End Sub
    ''' <summary>
    ''' This method creates the port DatumPoint1 and associates it with the output
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum is created at the origin on the Center aspect with its axis along Z.
        Dim pos As Position = New Position(0, 0, 0)
        'Create the Datum Shape
        Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Center, Ingr.SP3D.Equipment.Middle.Services.AxisDirection.AlongZAxis, pos, False)

        Dim datumPoint1BusinessObject As BusinessObject = datumShape
        ' Positioned at creation by the same routine used on refresh.
        EvaluateDatumPoint1(datumPoint1BusinessObject)

        Return datumPoint1BusinessObject
    End Function

    ''' <summary>
    ''' This method recomputes the 'port' and updates the values appropriately.
    ''' </summary>
    ''' <param name="businessObject">business object </param>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumShape As GenericShape = CType(businessObject, GenericShape)
        Dim relPos As Position = New Position(0, 0, 0)
        ' The zero offset keeps the datum shape on its parent's origin each time the assembly is
        ' evaluated.
        SetChildPositonRelativeToParent(datumShape, relPos)
    End Sub
    ''' <summary>
    ''' Wraps Math.Atan: returns the angle in radians, between −π/2 and π/2, whose tangent is d.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double

        Return Math.Atan(d)

    End Function

#Region "#Calculate Weight CG"
    'Implementing CG from ICustomWeightCG interface of Ingr.SP3D.Common.Middle.Services
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region
    ''' <summary>
    ''' Holds a copy of a pipe port definition's values. The constructor sets every field from the
    ''' definition once, so later reads come from these fields rather than from the definition.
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
        ''' Initializes a new instance of the <see cref="PipingPort"/> class.
        ''' </summary>
        ''' <param name="pipePortDef">The pipe port definition.</param>
        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only flanged ends keep a flange projection and seating depth; for any other
            ' termination class both are zero. The raw FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth fields still carry the definition's values.
            If pipePortDef.TerminationClass = Ingr.SP3D.ReferenceData.Middle.TerminationClass.Flanged Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            ' The flow direction enum is stored as its integer value in the Long field.
            FlowDirection = CInt(pipePortDef.FlowDirection)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is split into its numeric size here and its unit string on the next line, so the
            ' two must be read together.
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
            ' The termination class enum is stored as a number; the Flanged test above compares
            ' the enum itself before that conversion.
            TerminationClass = pipePortDef.TerminationClass
            TerminationSubClass = pipePortDef.TerminationSubClass
            WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback
        End Sub
    End Class
End Class
