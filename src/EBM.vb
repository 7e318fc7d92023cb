' Builds a parametric equipment symbol from the dimension inputs. ConstructOutputs draws the
' physical body as boxes, cylinders and trapezoid solids. EvaluateAssembly keeps a datum point and
' four cable ports attached to the placed equipment. Bodies and ports are all positioned with
' GetTransformationMatrix, which turns a translation and roll/pitch/yaw angles into a 4x4 matrix;
' bodies apply it through Transform, while ports combine it with the equipment's own matrix.
' EvaluateAssembly must cache the occurrence in _equipment before any port Create or Evaluate
' method runs, because they all read that field. Each assembly output is created once, re-placed
' on later evaluations unless the user controls it, and left alone once the user deletes it.
Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Common.Middle.Services

'''**********************************************************************************************************
''' <summary>
''' EBM:
'''     Equipment assembly definition with its physical shape, a datum point and four cable ports
''' </summary>
'''**********************************************************************************************************
<CacheOption(CacheOptionType.NonCached)> _
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class EBM
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' The occurrence cast to Equipment, stored at the start of EvaluateAssembly. The cable-port
    ''' Create and Evaluate methods read its Part.PartNumber and Matrix, so the field is Nothing
    ''' until EvaluateAssembly has run. Calling any of those methods before then would fail with a
    ''' null reference.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Input slot 1 is the catalog part. The numeric inputs take slots 2 to 13 in declaration
    ''' order, and each InputDouble attribute carries the input name, a short label and a default
    ''' value (the same numbers as the list below).
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ' A = 0.65405
    ' B = 0.62865
    ' C = 0.68326
    ' D = 0.1524
    ' E = 0.330962
    ' F = 0.367284
    ' G = 0.26035
    ' J = 0.0508
    ' K = 0.08255
    ' L = 0.079502
    ' P = 0.5588

    <InputDouble(2, "DimA", "A", 0.65405)> _
    Public DimA As InputDouble

    ''' <summary>
    ''' DimB sets the length of Cylinder2 and Cylinder3 and places the cable ports at z = ±DimB/2.
    ''' Together with DimA it forms the small step DimA − DimB (0.0254 with the defaults), which
    ''' sizes the mount boxes, and the Box2 height 2·DimB − DimA (0.60325).
    ''' </summary>
    <InputDouble(3, "DimB", "B", 0.62865)> _
    Public DimB As InputDouble

    ''' <summary>
    ''' DimC is the full Z height of Box1. It also scales the heights of Box3 and Box4 (15 %) and
    ''' the radius of Cylinder1 (2.5 %, which is 0.0170815 with the default).
    ''' </summary>
    <InputDouble(4, "DimC", "C", 0.68326)> _
    Public DimC As InputDouble

    ''' <summary>
    ''' DimD is only used as a Y offset. The mount boxes are laid out around y = DimD/2, and the
    ''' second and fourth mount groups are shifted by −DimD.
    ''' </summary>
    <InputDouble(5, "DimD", "D", 0.1524)> _
    Public DimD As InputDouble

    ''' <summary>
    ''' DimE is the Y width of Box1. Box2 is 80 % of it wide, and Box5 and Box6 are extruded by 30 %
    ''' of it. A zero or negative DimE skips Box5 and Box6.
    ''' </summary>
    <InputDouble(6, "DimE", "E", 0.330962)> _
    Public DimE As InputDouble

    ''' <summary>
    ''' DimF places Box3, Box4, Box5, Box6 and Cylinder1 at y = ±DimF/2. Cylinder1 is only drawn
    ''' while DimF exceeds 0.8 × DimE.
    ''' </summary>
    <InputDouble(7, "DimF", "F", 0.367284)> _
    Public DimF As InputDouble

    ''' <summary>
    ''' DimG drives the X depth of the body. Box1 to Box4 exist only when DimG is positive, and most
    ''' X translations and extrusion lengths below are fractions of DimG.
    ''' </summary>
    <InputDouble(8, "DimG", "G", 0.26035)> _
    Public DimG As InputDouble

    ''' <summary>
    ''' DimJ is the diameter of Cylinder2, and Cylinder3 uses half of it. With the default 0.0508
    ''' the radii are 0.0254 and 0.0127.
    ''' </summary>
    <InputDouble(9, "DimJ", "J", 0.0508)> _
    Public DimJ As InputDouble

    ''' <summary>
    ''' DimK is the X offset, applied as −DimK, shared by Cylinder2, Cylinder3 and all four cable
    ''' ports.
    ''' </summary>
    <InputDouble(10, "DimK", "K", 0.08255)> _
    Public DimK As InputDouble

    ''' <summary>
    ''' DimL is the Y offset of Cylinder3 and of cable ports 3 and 4. Ports 1 and 2 stay at y = 0.
    ''' </summary>
    <InputDouble(11, "DimL", "L", 0.079502)> _
    Public DimL As InputDouble

    <InputDouble(12, "DimM", "G", 0.26035)> _
    Public DimM As InputDouble

    ''' <summary>
    ''' DimP offsets Box3, Cylinder1 and TruncatedRectangularPrism2 along Z from the −DimB/2 side,
    ''' giving z = −DimB/2 + DimP, which is 0.244475 with the defaults. Box4 uses the mirrored value
    ''' DimB/2 − DimP.
    ''' </summary>
    <InputDouble(13, "DimP", "P", 0.5588)> _
    Public DimP As InputDouble

    ''' <summary>
    ''' Assembly outputs 1 to 5 are created and maintained by EvaluateAssembly rather than drawn in
    ''' ConstructOutputs. The datum point hides the IJUADATUMSHAPE properties, while each port
    ''' demotes IJNOZZLEORIENTATION.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.hide)> _
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Port 1 sits at (−DimK, 0, DimB/2) in the equipment's local frame. CreateCablePort1 builds
    ''' it, and EvaluateCablePort1 sets its location and normal.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.demote)> _
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Port 2 is port 1 mirrored to z = −DimB/2.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.demote)> _
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' Port 3 is port 1 shifted by DimL in Y.
    ''' </summary>
    <AssemblyOutput(4, "CablePort3")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.demote)> _
    Public CablePort3 As AssemblyOutput

    ''' <summary>
    ''' Port 4 is port 3 mirrored to z = −DimB/2.
    ''' </summary>
    <AssemblyOutput(5, "CablePort4")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.demote)> _
    Public CablePort4 As AssemblyOutput

    ''' <summary>
    ''' The physical aspect holds the named solids, which ConstructOutputs fills by key. Keys
    ''' guarded by an If are absent when their condition fails, so the set of outputs changes with
    ''' the inputs, as the VariableOutputs attribute on the class allows.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

    '''***********************************************************************************
    ''' <summary>
    ''' Return a matrix that represents the input transformations. Angles in radians.
    '''  Z ROTATION (Yaw)
    '''  Y ROTATION (Pitch)
    '''  X ROTATION (Roll)
    ''' </summary>
    '''***********************************************************************************
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' Computes half-angle sines and cosines for the rotation: roll is eulerAngles.X, pitch is
        ' .Y and yaw is .Z, all in radians.
        Dim sinHalfPitch As Double = Sin(eulerAngles.Y / 2)
        Dim cosHalfPitch As Double = Cos(eulerAngles.Y / 2)
        Dim sinHalfYaw As Double = Sin(eulerAngles.Z / 2)
        Dim cosHalfYaw As Double = Cos(eulerAngles.Z / 2)
        Dim sinHalfRoll As Double = Sin(eulerAngles.X / 2)
        Dim cosHalfRoll As Double = Cos(eulerAngles.X / 2)
        ' These two products are shared by qx and qw, so each is computed only once.
        Dim cosPitchCosYaw As Double = cosHalfPitch * cosHalfYaw
        Dim sinPitchSinYaw As Double = sinHalfPitch * sinHalfYaw
        ' qx, qy, qz and qw form the unit quaternion for yaw, then pitch, then roll (Z-Y-X order).
        ' Example: angles (0, π, 0) give a half pitch of π/2, so qy = 1 and qx, qz and qw are 0 up
        ' to rounding, since cos(π/2) is about 6e-17 in floating point.
        Dim qx As Double = sinHalfRoll * cosPitchCosYaw - cosHalfRoll * sinPitchSinYaw
        Dim qy As Double = cosHalfRoll * sinHalfPitch * cosHalfYaw + sinHalfRoll * cosHalfPitch * sinHalfYaw
        Dim qz As Double = cosHalfRoll * cosHalfPitch * sinHalfYaw - sinHalfRoll * sinHalfPitch * cosHalfYaw
        Dim qw As Double = cosHalfRoll * cosPitchCosYaw + sinHalfRoll * sinPitchSinYaw
        '
        Dim tranMatrix As New Matrix4X4
        ' Slots 0–2 receive the image of the X axis, slots 4–6 the Y axis and slots 8–10 the Z
        ' axis; this is standard quaternion-to-rotation algebra. With angles (0, π, 0) the slots
        ' come out as X = (−1, 0, 0), Y = (0, 1, 0) and Z = (0, 0, −1), a half-turn about Y that
        ' reverses both X and Z.
        tranMatrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        tranMatrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        tranMatrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        ' Slots 3, 7 and 11 are zero and slot 15 is one, so the result is a plain rigid placement
        ' with no perspective part.
        tranMatrix.SetIndexValue(3, 0)
        tranMatrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        tranMatrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        tranMatrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        tranMatrix.SetIndexValue(7, 0)
        ' With angles (0, π/2, 0), which the cylinders, mounts and ports use, qy = qw = 0.7071.
        ' Slots 0–2 become (0, 0, −1) and slots 8–10 become (1, 0, 0), so local X is turned onto
        ' −Z, local Z onto +X, and Y is unchanged.
        tranMatrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        tranMatrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        tranMatrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        tranMatrix.SetIndexValue(11, 0)
        ' The translation is stored as given, unrotated. It is the position of the local origin in
        ' the parent frame.
        tranMatrix.SetIndexValue(12, translation.X)
        tranMatrix.SetIndexValue(13, translation.Y)
        tranMatrix.SetIndexValue(14, translation.Z)
        tranMatrix.SetIndexValue(15, 1)
        Return tranMatrix
    End Function
    '''**********************************************************************************
    ''' <summary>
    ''' Construct outputs.
    ''' </summary>
    '''**********************************************************************************
    Protected Overrides Sub ConstructOutputs()
        Try

            ' The helper keeps an active matrix between calls. Each block below resets it before
            ' drawing, so no block depends on what an earlier block left set.
            Dim oSymbolGeomHelper As New SymbolGeometryHelper

            ' oTransformMatrix1 places the main body, and oTransformMatrix3 to oTransformMatrix6
            ' place the four mount groups. oTransformMatrix2 is the scratch placement rebuilt for
            ' every solid.
            Dim oTransformMatrix1 As Matrix4X4
            Dim oTransformMatrix2 As Matrix4X4
            Dim oTransformMatrix3 As Matrix4X4
            Dim oTransformMatrix4 As Matrix4X4
            Dim oTransformMatrix5 As Matrix4X4
            Dim oTransformMatrix6 As Matrix4X4

            Dim oTranslation As Vector
            Dim oRotationVector As Vector
            Dim oShape As Geometry3d
            Dim oStrokeCurveCollection As Collection(Of Position)
            '
            oTransformMatrix2 = New Matrix4X4
            oTransformMatrix1 = New Matrix4X4
            oTransformMatrix3 = New Matrix4X4
            oTransformMatrix4 = New Matrix4X4
            oTransformMatrix5 = New Matrix4X4
            oTransformMatrix6 = New Matrix4X4
            '
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            ' Zero translation and zero angles give qw = 1 and an identity matrix. Every later
            ' product oTransformMatrix1 * oTransformMatrix2 therefore equals oTransformMatrix2,
            ' and changing this one matrix would move all main-body solids together.
            oTransformMatrix1 = GetTransformationMatrix(oTranslation, oRotationVector)
            '
            If (DimG.Value * 0.2 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.5, 0, 0)
                ' The guard DimG*0.2 > 0 holds exactly when DimG is positive. Box1 is pushed to x
                ' = −DimG/2 and given a half-turn about Y, so its +X extrusion runs toward −X.
                ' With the default DimG of 0.26035 it spans x = −0.130175 to −0.182245, a length
                ' of DimG*0.2 = 0.05207.
                oRotationVector = New Vector(0, PI, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' The outline is a DimE by DimC rectangle in the local YZ plane, centred on the
                ' origin, and the fifth point repeats the first to close it. The half-turn about Y
                ' flips Z, which leaves this symmetric rectangle unchanged.
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimE.Value / 2, -DimC.Value / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimE.Value / 2, DimC.Value / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimE.Value / 2, DimC.Value / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))
                ' Projection3d sweeps the closed outline along local +X by the given length.
                ' Transform then moves the finished solid from the local frame into place.
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimG.Value * 0.2, True)
                oShape.Transform(oTransformMatrix2)
                ' Output keys are fixed names. A key left unassigned because its guard failed is
                ' simply missing from the aspect on that evaluation.
                Me.SimplePhysical.Outputs("Box1") = oShape
            End If
            '
            If (DimG.Value * 0.4 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.1, 0, 0)
                ' Box2 starts at x = −DimG*0.1 and, after the half-turn, extends DimG*0.4 toward
                ' −X, ending at −DimG*0.5, exactly where Box1 begins. With the defaults it spans
                ' −0.026035 to −0.130175.
                oRotationVector = New Vector(0, PI, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                ' Box2's Z height is DimB − (DimA − DimB) = 2·DimB − DimA, which is 0.60325 with
                ' the defaults, and its Y width is 80 % of DimE (0.2647696). Once DimA reaches
                ' twice DimB the height becomes zero or negative, while the guard still only
                ' checks DimG.
                oStrokeCurveCollection.Add(New Position(0, -DimE.Value * 0.8 / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimE.Value * 0.8 / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimE.Value * 0.8 / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimE.Value * 0.8 / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimE.Value * 0.8 / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                ' The extrusion is twice as long as Box1's, DimG*0.4 = 0.10414 with the defaults.
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimG.Value * 0.4, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Box2") = oShape
            End If
            '
            If (DimG.Value * 0.2 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.25 / 2 - DimG.Value * 0.5, DimF.Value * 0.5, -DimB.Value * 0.5 + DimP.Value)
                ' Box3's origin is x = −DimG*0.125 − DimG*0.5 = −DimG*0.625 (−0.16271875), y =
                ' DimF/2 (0.183642) and z = −DimB/2 + DimP (0.244475). The −π/2 yaw turns local X
                ' onto −Y, so the box extends DimG*0.2 from y = 0.183642 back to 0.131572.
                oRotationVector = New Vector(0, 0, -PI / 2)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                ' Under the −π/2 yaw, local Y maps onto +X. The DimG*0.25 width, centred on x =
                ' −DimG*0.625, therefore spans −DimG*0.5 to −DimG*0.75, starting at Box1's near
                ' face, and the Z height is 15 % of DimC.
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimG.Value * 0.2, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Box3") = oShape
            End If
            '
            If (DimG.Value * 0.2 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.25 / 2 - DimG.Value * 0.5, DimF.Value * 0.5, DimB.Value * 0.5 - DimP.Value)
                ' Box4 mirrors Box3 in Z: it has the same x and y, and z = DimB/2 − DimP
                ' (−0.244475 with the defaults).
                oRotationVector = New Vector(0, 0, -PI / 2)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.25 / 2, DimC.Value * 0.15 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.25 / 2, -DimC.Value * 0.15 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimG.Value * 0.2, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Box4") = oShape
            End If
            '
            If (DimE.Value * 0.3 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.1 / 2, -DimF.Value * 0.5, DimA.Value * 0.2)
                ' Box5 sits at y = −DimF/2 and z = DimA*0.2 (0.13081). The +π/2 yaw turns local X
                ' onto +Y, so the box extends DimE*0.3 (0.0992886) from the −Y side toward y = 0.
                ' It is skipped when DimE is not positive.
                oRotationVector = New Vector(0, 0, PI / 2)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                ' The DimG*0.1 width of the profile lands along X, spanning x = 0 to −DimG*0.1
                ' around the −DimG*0.05 centre. Its Z height is 3·(DimA − DimB), which is 0.0762
                ' with the defaults.
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimE.Value * 0.3, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Box5") = oShape
            End If
            '
            If (DimE.Value * 0.3 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.1 / 2, DimF.Value * 0.5, DimA.Value * 0.2)
                ' Box6 is Box5 moved to y = +DimF/2 with the opposite yaw, so it also extends
                ' toward y = 0.
                oRotationVector = New Vector(0, 0, -PI / 2)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.1 / 2, (DimA.Value - DimB.Value) * 3 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -DimG.Value * 0.1 / 2, -(DimA.Value - DimB.Value) * 3 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimE.Value * 0.3, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Box6") = oShape
            End If
            '
            If ((DimF.Value - DimE.Value) / 2 + DimE.Value * 0.1 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(DimC.Value * 0.05 / 2 - DimG.Value * 0.5, -DimF.Value * 0.5, -DimB.Value * 0.5 + DimP.Value)
                ' This block runs only when (DimF − DimE)/2 + DimE*0.1 > 0, which simplifies to
                ' DimF > 0.8 × DimE. The defaults give 0.0512572, and the same expression is the
                ' cylinder length. The cylinder sits at x = DimC*0.025 − DimG/2 (−0.1130935), y =
                ' −DimF/2, z = −DimB/2 + DimP, with radius DimC*0.025 (0.0170815).
                oRotationVector = New Vector(0, 0, PI / 2)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
                ' show cylinder
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' The helper builds the cylinder in its own local frame under the active matrix
                ' just reset. The yaw and translation are applied afterwards through Transform,
                ' not through the helper.
                oShape = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimC.Value * 0.05 / 2, (DimF.Value - DimE.Value) / 2 + DimE.Value * 0.1)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Cylinder1") = oShape
            End If
            '
            If (DimB.Value > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimK.Value, 0, DimB.Value * 0.5)
                ' Cylinder2 uses the same translation and rotation as cable port 1, (−DimK, 0,
                ' DimB/2) with pitch π/2, so the drawn solid and the port share one local frame.
                ' Its diameter is DimJ and its length is DimB; the block is skipped when DimB is
                ' not positive.
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
                ' show cylinder
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oShape = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Cylinder2") = oShape
            End If
            '
            If (DimB.Value > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimK.Value, DimL.Value, DimB.Value * 0.5)
                ' Cylinder3 shares cable port 3's frame, (−DimK, DimL, DimB/2). Its radius
                ' DimJ/2/2 is half that of Cylinder2, 0.0127 with the defaults.
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
                ' show cylinder
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oShape = oSymbolGeomHelper.CreateCylinder(OccurrenceConnection, DimJ.Value / 2 / 2, DimB.Value)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Cylinder3") = oShape
            End If
            '
            oTranslation = New Vector(-DimG.Value * 0.7, 0, 0)
            ' TruncatedRectangularPrism1 has no guard and is produced on every run. Its origin at
            ' x = −DimG*0.7 (−0.182245) is the far end of Box1, −DimG*0.5 − DimG*0.2.
            oRotationVector = New Vector(0, PI, 0)
            ' calculate the transformation matrix relative to the world origin Then relative to the part
            oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
            oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
            ' show rectangular prism
            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            ' With the defaults the size arguments evaluate to 0.2316734, 0.60325, 0.165481,
            ' 0.523113 and 0.078105. The constant 16-value matrix passed to Transform below has
            ' exactly one 1 in each of its first three groups of four and no translation, so it
            ' only permutes the trapezoid's axes inside that single Transform.
            oShape = oSymbolGeomHelper.CreateTrapezoid(OccurrenceConnection, DimE.Value * 0.7, DimB.Value - (DimA.Value - DimB.Value), DimE.Value * 0.5, (-DimB.Value * 0.5 + DimP.Value) * 2 + DimC.Value * 0.05, DimG.Value * 0.3, True)
            ' make sure the orientation is correct by using an additional matrix (needed to be applied to make sure the orientation of the shape is diffent (e.g. only changing the rotation matrix, does not turn an origin shape in this case for whatever reason)
            ' apply translation and rotation
            oShape.Transform(oTransformMatrix2 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            Me.SimplePhysical.Outputs("TruncatedRectangularPrism1") = oShape
            '
            oTranslation = New Vector(DimC.Value * 0.05 / 2 - DimG.Value * 0.5, -DimF.Value * 0.5 - (DimE.Value - DimF.Value) / 4, -DimB.Value * 0.5 + DimP.Value)
            ' TruncatedRectangularPrism2 is also unguarded and shares Cylinder1's x and z. Its y =
            ' −DimF/2 − (DimE − DimF)/4 moves a quarter of the DimF − DimE gap toward y = 0,
            ' giving −0.1745615 with the defaults.
            oRotationVector = New Vector(0, PI, 0)
            ' calculate the transformation matrix relative to the world origin Then relative to the part
            oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
            oTransformMatrix2 = oTransformMatrix1 * oTransformMatrix2
            ' show rectangular prism
            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            ' With the defaults the size arguments are 0.018161, 0.0170815, 0.018161, 0.034163 and
            ' 0.1472565; the last is DimG/2 plus Cylinder1's radius. Orientation then goes through
            ' the same axis-permuting matrix as the first trapezoid.
            oShape = oSymbolGeomHelper.CreateTrapezoid(OccurrenceConnection, (DimF.Value - DimE.Value) / 2, DimC.Value * 0.05 / 2, (DimF.Value - DimE.Value) / 2, DimC.Value * 0.05, DimG.Value * 0.5 + DimC.Value * 0.05 / 2, True)
            ' make sure the orientation is correct by using an additional matrix (needed to be applied to make sure the orientation of the shape is diffent (e.g. only changing the rotation matrix, does not turn an origin shape in this case for whatever reason)
            ' apply translation and rotation
            oShape.Transform(oTransformMatrix2 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            Me.SimplePhysical.Outputs("TruncatedRectangularPrism2") = oShape
            '
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            ' Mount group 1 uses oTransformMatrix3, another identity. Groups 2–4 below repeat the
            ' same three boxes and differ only in their group matrix: (0, −DimD, 0); (−DimG*0.1,
            ' 0, 0) with a half-turn about Y; and (−DimG*0.1, −DimD, 0) with the same half-turn.
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix3 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' Mount Box1 needs DimA*0.15 > DimA − DimB, which simplifies to DimB > 0.85 × DimA.
            ' With the defaults the margin is 0.0981075 − 0.0254 = 0.0727075, which is also this
            ' box's extrusion length.
            If ((DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                ' The centre is (−DimG*0.05, DimD/2, DimB/2 − (DimA − DimB)/2) = (−0.0130175,
                ' 0.0762, 0.301625). Pitch π/2 turns local X onto −Z, so the box extends down to z
                ' = 0.301625 − 0.0727075 = 0.2289175, which is DimA*0.35.
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix3 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                ' Under pitch π/2, local Y stays Y and local Z becomes X. The 3·(DimA − DimB)
                ' width (0.0762) therefore spans y = 0.0381 to 0.1143, and the DimG*0.1 width
                ' spans x = 0 to −0.026035.
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount1Box1") = oShape
            End If
            '
            If (DimA.Value * 0.15 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                ' Mount Box2's Y centre simplifies to DimD/2 + (DimA − DimB) (0.1016), so its
                ' 0.0254 width covers y = 0.0889 to 0.1143, flush with Box1's outer edge. It
                ' starts higher, at z = DimA/2 (0.327025), and extruding DimA*0.15 it ends at
                ' DimA*0.35, level with Box1.
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix3 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount1Box2") = oShape
            End If
            '
            If (DimA.Value * 0.15 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                ' Mount Box3 mirrors Box2 about y = DimD/2. Its centre is DimD/2 − (DimA − DimB)
                ' (0.0508), covering y = 0.0381 to 0.0635 along Box1's other edge.
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix3 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount1Box3") = oShape
            End If
            '
            ' define translation and rotation
            oTranslation = New Vector(0, -DimD.Value, 0)
            ' Group 2's matrix is group 1's identity with a −DimD shift in Y. The three blocks
            ' below reuse group 1's box matrices unchanged, with oTransformMatrix4 as the outer
            ' factor.
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix4 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' This is the same guard as in group 1. A non-positive margin drops only the first box
            ' of each group, while the other two remain as long as DimA is positive.
            If ((DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix4 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount2Box1") = oShape
            End If
            '
            If (DimA.Value * 0.15 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix4 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount2Box2") = oShape
            End If
            '
            If (DimA.Value * 0.15 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix4 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount2Box3") = oShape
            End If
            '
            oTranslation = New Vector(-DimG.Value * 0.1, 0, 0)
            ' Group 3's matrix pairs a −DimG*0.1 shift in X with a half-turn about Y. Because the
            ' box matrices are identical to group 1's, this outer matrix alone decides where the
            ' copy lands.
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix5 = GetTransformationMatrix(oTranslation, oRotationVector)
            If ((DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix5 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount3Box1") = oShape
            End If
            '
            If (DimA.Value * 0.15 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix5 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount3Box2") = oShape
            End If
            '
            If (DimA.Value * 0.15 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix5 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount3Box3") = oShape
            End If
            '
            oTranslation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            ' Group 4's matrix combines group 2's −DimD shift in Y with group 3's X shift and
            ' half-turn.
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix6 = GetTransformationMatrix(oTranslation, oRotationVector)
            If ((DimA.Value * 0.15 - (DimA.Value - DimB.Value)) > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5, DimB.Value * 0.5 - (DimA.Value - DimB.Value) / 2)
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix6 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) * 3 / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount4Box1") = oShape
            End If
            '
            If (DimA.Value * 0.15 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix6 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount4Box2") = oShape
            End If
            '
            If (DimA.Value * 0.15 > 0) Then
                ' define translation and rotation
                oTranslation = New Vector(-DimG.Value * 0.05, DimD.Value * 0.5 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                oRotationVector = New Vector(0, PI / 2, 0)
                ' calculate the transformation matrix relative to the world origin Then relative to the part
                oTransformMatrix2 = GetTransformationMatrix(oTranslation, oRotationVector)
                oTransformMatrix2 = oTransformMatrix6 * oTransformMatrix2
                ' show rectangular prism
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oStrokeCurveCollection = New Collection(Of Position)
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, (DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, DimG.Value * 0.1 / 2, False))
                oStrokeCurveCollection.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -DimG.Value * 0.1 / 2, False))
                oShape = New Projection3d(New LineString3d(oStrokeCurveCollection), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                oShape.Transform(oTransformMatrix2)
                Me.SimplePhysical.Outputs("Mount4Box3") = oShape
            End If
            '
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix1 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix3 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, -DimD.Value, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix4 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, 0, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix5 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix6 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix1 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix3 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, -DimD.Value, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix4 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, 0, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix5 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix6 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix1 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix3 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, -DimD.Value, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix4 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, 0, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix5 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix6 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix1 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix3 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, -DimD.Value, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix4 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, 0, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix5 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix6 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix1 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix3 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(0, -DimD.Value, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix4 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, 0, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix5 = GetTransformationMatrix(oTranslation, oRotationVector)
            ' define translation and rotation
            oTranslation = New Vector(-DimG.Value * 0.1, -DimD.Value, 0)
            oRotationVector = New Vector(0, PI, 0)
            oTransformMatrix6 = GetTransformationMatrix(oTranslation, oRotationVector)
        Catch ex As Exception
            ' The bare Throw rethrows with the original stack trace. Outputs already assigned to
            ' the aspect before the failure are not removed here.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Evaluate the assembly.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try

            ' _equipment must be set first, because every port Create and Evaluate method below
            ' reads its Part and Matrix. DirectCast raises InvalidCastException when the
            ' occurrence is not Equipment.
            _equipment = DirectCast(Occurrence, Equipment)

            ' CablePorts
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                ' Each output goes through the same cycle. A user deletion is respected by
                ' skipping the output. A missing output is created, and its Create method
                ' evaluates it once itself. An existing output is re-placed only while the user
                ' has not taken over its behaviour.
                If Me.DatumPoint1.Output Is Nothing Then
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                        EvaluateDatumPoint1(Me.DatumPoint1.Output)
                    End If
                End If
                ' CanDeleteIndependently follows the same user-control test, so only outputs whose
                ' behaviour the user controls may be deleted on their own. A freshly created
                ' output is tested the same way.
                Me.DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If
            ' The ports follow in index order after the datum point. Each port reads only the
            ' inputs and _equipment, not the other outputs.
            If Not Me.CablePort1.HasBeenDeletedByUser Then
                If Me.CablePort1.Output Is Nothing Then
                    Me.CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                        EvaluateCablePort1(Me.CablePort1.Output)
                    End If
                End If
                Me.CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If
            If Not Me.CablePort2.HasBeenDeletedByUser Then
                If Me.CablePort2.Output Is Nothing Then
                    Me.CablePort2.Output = CreateCablePort2()
                Else
                    If Not IsBehaviorControlledByUser(Me.CablePort2.Output) Then
                        EvaluateCablePort2(Me.CablePort2.Output)
                    End If
                End If
                Me.CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort2.Output)
            End If
            If Not Me.CablePort3.HasBeenDeletedByUser Then
                If Me.CablePort3.Output Is Nothing Then
                    Me.CablePort3.Output = CreateCablePort3()
                Else
                    If Not IsBehaviorControlledByUser(Me.CablePort3.Output) Then
                        EvaluateCablePort3(Me.CablePort3.Output)
                    End If
                End If
                Me.CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort3.Output)
            End If
            If Not Me.CablePort4.HasBeenDeletedByUser Then
                If Me.CablePort4.Output Is Nothing Then
                    Me.CablePort4.Output = CreateCablePort4()
                Else
                    If Not IsBehaviorControlledByUser(Me.CablePort4.Output) Then
                        EvaluateCablePort4(Me.CablePort4.Output)
                    End If
                End If
                Me.CablePort4.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort4.Output)
            End If

            ' Weight and CG are handled last, through this class's own ICustomWeightCG member,
            ' after every port has been created or updated.
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Creates the Cable Port.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' The port is numbered 1, tagged with the part number, and tied to the equipment seen as
        ' its ISystem. Creation only builds the object; position and normal come from
        ' EvaluateCablePort1, so a new port and a re-evaluated one are always placed by the same
        ' code.
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, CType(Me._equipment, ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        '
        Dim businessObject As BusinessObject = cablePort
        ' Evaluating right after construction gives a new port the same placement a later
        ' re-evaluation would.
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function
    ''' <summary>
    ''' Evaluates the Cable Port.
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
        ' DirectCast expects the stored output to be a CablePort; any other type raises
        ' InvalidCastException.
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        '
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.FacePlacement
        '
        Dim oTranslation = New Vector(-DimK.Value, 0, DimB.Value * 0.5)
        Dim oRotationVector = New Vector(0, PI / 2, 0)
        ' The local frame is (−DimK, 0, DimB/2) with pitch π/2, the same as Cylinder2, so with the
        ' defaults the port sits at (−0.08255, 0, 0.314325) before the equipment matrix is
        ' applied. The local X axis after the pitch is (0, 0, −1). The CType is needed because
        ' GetTransformationMatrix declares no return type and so returns Object.
        Dim oEquipmentPlacementMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oTranslation, oRotationVector), Matrix4X4)
        '
        cablePort.Location = oEquipmentPlacementMatrix.Origin
        ' Location and normal are read from the combined matrix, so moving or rotating the
        ' equipment moves the port on the next evaluation. The placement type is likewise set
        ' again on every evaluation.
        cablePort.NormalVector = oEquipmentPlacementMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Creates the Cable Port.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        ' Follows the same pattern as CreateCablePort1, with port number 2.
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 2, CType(Me._equipment, ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        '
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function
    ''' <summary>
    ''' Evaluates the Cable Port.
    ''' </summary>
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        '
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.FacePlacement
        '
        Dim oTranslation = New Vector(-DimK.Value, 0, -DimB.Value * 0.5)
        Dim oRotationVector = New Vector(0, PI / 2, 0)
        ' Port 2 mirrors port 1 to z = −DimB/2 (−0.314325 with the defaults) with the same pitch,
        ' so its local X axis is also (0, 0, −1).
        Dim oEquipmentPlacementMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oTranslation, oRotationVector), Matrix4X4)
        '
        cablePort.Location = oEquipmentPlacementMatrix.Origin
        cablePort.NormalVector = oEquipmentPlacementMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Creates the Cable Port.
    ''' </summary>
    Private Function CreateCablePort3() As BusinessObject
        ' Follows the same pattern as CreateCablePort1, with port number 3.
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 3, CType(Me._equipment, ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort3.Output
        '
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort3(businessObject)
        Return businessObject
    End Function
    ''' <summary>
    ''' Evaluates the Cable Port.
    ''' </summary>
    Private Sub EvaluateCablePort3(businessObject As BusinessObject)
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        '
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.FacePlacement
        '
        Dim oTranslation = New Vector(-DimK.Value, DimL.Value, DimB.Value * 0.5)
        Dim oRotationVector = New Vector(0, PI / 2, 0)
        ' Port 3 uses Cylinder3's frame, (−DimK, DimL, DimB/2), which is (−0.08255, 0.079502,
        ' 0.314325) with the defaults.
        Dim oEquipmentPlacementMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oTranslation, oRotationVector), Matrix4X4)
        '
        cablePort.Location = oEquipmentPlacementMatrix.Origin
        cablePort.NormalVector = oEquipmentPlacementMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Creates the Cable Port.
    ''' </summary>
    Private Function CreateCablePort4() As BusinessObject
        ' Follows the same pattern as CreateCablePort1, with port number 4.
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 4, CType(Me._equipment, ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort4.Output
        '
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort4(businessObject)
        Return businessObject
    End Function
    ''' <summary>
    ''' Evaluates the Cable Port.
    ''' </summary>
    Private Sub EvaluateCablePort4(businessObject As BusinessObject)
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        '
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.FacePlacement
        '
        Dim oTranslation = New Vector(-DimK.Value, DimL.Value, -DimB.Value * 0.5)
        Dim oRotationVector = New Vector(0, PI / 2, 0)
        ' Port 4 is port 3 mirrored to z = −DimB/2, keeping the DimL offset in Y.
        Dim oEquipmentPlacementMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oTranslation, oRotationVector), Matrix4X4)
        '
        cablePort.Location = oEquipmentPlacementMatrix.Origin
        cablePort.NormalVector = oEquipmentPlacementMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Creates the datum shape.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum shape is created in the Physical aspect, with X as its axis direction,
        ' relative to the parent origin.
        Dim parentPosition As Position = New Position(0, 0, 0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Physical, AxisDirection.XAxis, parentPosition, False)
        '
        Dim businessObject As BusinessObject = shape
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function
    ''' <summary>
    ''' Evaluates the datum shape.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
        Dim shape As GenericShape = DirectCast(businessObject, GenericShape)
        '
        Dim newParentPosition As Position = New Position(0.0, 0.0, 0.0)
        ' Every evaluation puts the datum back at the parent origin (0, 0, 0). A datum moved by
        ' hand therefore keeps its position only while the user controls its behaviour, because
        ' EvaluateAssembly then skips this call.
        SetChildPositonRelativeToParent(shape, newParentPosition)
    End Sub
    ''' <summary>
    ''' Thin wrapper over Math.Atan. It returns the angle in radians, between −π/2 and π/2, whose
    ''' tangent is d; NaN gives NaN, and ±infinity give ±π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function
#Region "ICustomWeightCG Members"
    ''' <summary>
    ''' Evaluate the WeightCG object.
    ''' </summary>
    ''' <param name="businessObject">Provides the businessObject for the Equipment.</param>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub
#End Region
    '''***********************************************************************************************************
    ''' <summary>
    ''' Represents the basic properties of a piping port on a nozzle
    ''' </summary>
    '''***********************************************************************************************************
    Private Class PipingPort
        ''' <summary>
        ''' A plain value holder filled field by field from a PipePortDef in the constructor. Its
        ''' fields are public and can be changed afterwards.
        ''' </summary>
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
        '
        Public Sub New(ByVal pipePortDef As PipePortDef)
            ' Fields are copied straight across, except FlangeProjection and SeatingDepth, which
            ' are chosen below, and the two parts of NPD.
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are filled only when TerminationClass equals 5;
            ' for any other class both are set to 0. The raw FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth values are still kept in their own fields.
            If (pipePortDef.TerminationClass = 5) Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            ' FlowDirection is converted with CInt and then widened to Long. A value outside the
            ' Integer range would overflow at the CInt.
            FlowDirection = CInt(pipePortDef.FlowDirection)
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
End Class
