' Builds the parametric 3D model of an equipment assembly: an LED housing hung below two
' swivelling ceiling brackets, with a cone at each end. It also maintains the assembly's datum
' point and three cable ports. ConstructOutputs reads the fourteen dimension inputs and turns each
' translation and Euler-angle pair into a 4x4 matrix through GetTransformationMatrix. It then
' places each extruded, revolved or cylindrical solid under a name in the physical aspect.
' EvaluateAssembly runs separately and stores the occurrence in _equipment first, because the
' cable port routines read its part number and placement matrix. Port and datum outputs are
' created once and are re-placed later only while the user has not taken control of them.
Imports System.Collections.ObjectModel

Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The class pairs a catalog part input at index 1 with fourteen numeric inputs at indices 2 to 15,
''' which drive ConstructOutputs and the port placement routines. It also declares four assembly
''' outputs at indices 1 to 4, which EvaluateAssembly fills.
''' </summary>
<CacheOptionAttribute(CType(4, CacheOptionType))> _
<SymbolVersionAttribute("1.0.0.0")> _
<VariableOutputsAttribute()> _
Public Class MLLA_OCW
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Class Variables"
    ''' <summary>
    ''' Set from Me.Occurrence at the start of EvaluateAssembly and read by the cable port routines
    ''' for the part number and the placement matrix. ConstructOutputs does not touch it, so those
    ''' routines can only run after EvaluateAssembly has assigned it.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Boilerplate"

    ''' <summary>
    ''' Represents a catalog part that provides the dimensions of this assembly.
    ''' </summary>
    <InputCatalogPartAttribute(1)> _
    Public InputCatalogPart As InputCatalogPart

#End Region

#Region "Dimension Input Properties"

    ''' <summary>
    ''' Each input below is read through .Value, and the third attribute argument is its default.
    ''' The worked figures further down use these defaults, for example DimBMGap1 = 0.0508 and
    ''' DimBMGap2 = 0.52705.
    ''' </summary>
    <InputDoubleAttribute(2, "DimBMGap1", "Body Mount Gap 1", 0.0508)> _
    Public DimBMGap1 As InputDouble

    <InputDoubleAttribute(3, "DimBMGap2", "Body Mount Gap 2", 0.52705)> _
    Public DimBMGap2 As InputDouble

    <InputDoubleAttribute(4, "DimBracketMtGap", "Bracket Mount Gap", 0.04572)> _
    Public DimBracketMtGap As InputDouble

    <InputDoubleAttribute(5, "DimBracketThk", "Bracket Thickness", 0.00508)> _
    Public DimBracketThk As InputDouble

    <InputDoubleAttribute(6, "DimCMGap", "Ceiling Mount Gap", 0.72263)> _
    Public DimCMGap As InputDouble

    <InputDoubleAttribute(7, "DimCMHeight", "Ceiling Mount Height", 0.205232)> _
    Public DimCMHeight As InputDouble

    <InputDoubleAttribute(8, "DimCPHeight", "Conduit Port Height", 0.08382)> _
    Public DimCPHeight As InputDouble

    <InputDoubleAttribute(9, "DimHeight", "Height", 0.112268)> _
    Public DimHeight As InputDouble

    <InputDoubleAttribute(10, "DimLEDLength", "LED Length", 0.6096)> _
    Public DimLEDLength As InputDouble

    ''' <summary>
    ''' Used as radians. It is the roll of the LED frame m2, and it feeds Math.Sin and Math.Cos when
    ''' cable port 3 is placed, so a non-zero value tilts the LED body and moves port 3 with it.
    ''' </summary>
    <InputDoubleAttribute(11, "DimLEDRotAngle", "LED Rotation Angle", 0)> _
    Public DimLEDRotAngle As InputDouble

    <InputDoubleAttribute(12, "DimLEDWidth", "LED Width", 0.150622)> _
    Public DimLEDWidth As InputDouble

    <InputDoubleAttribute(13, "DimLength", "Length", 0.658876)> _
    Public DimLength As InputDouble

    ''' <summary>
    ''' Applied as the roll of bracket frame m4 and negated for bracket frame m5, so the two
    ''' brackets turn in opposite senses about their own X axes.
    ''' </summary>
    <InputDoubleAttribute(14, "DimSwivelAngle", "Swivel Angle", 0)> _
    Public DimSwivelAngle As InputDouble

    <InputDoubleAttribute(15, "DimWidth", "Width", 0.17526)> _
    Public DimWidth As InputDouble

#End Region

#Region "Output Properties"

    ''' <summary>
    ''' None of these four outputs is built in ConstructOutputs; EvaluateAssembly creates or
    ''' refreshes each one by the index given here.
    ''' </summary>
    <AssemblyOutputAttribute(1, "DatumPoint1")> _
    <CustomPropertyManagementAttribute("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutputAttribute(2, "CablePort1")> _
    <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort1 As AssemblyOutput

    <AssemblyOutputAttribute(3, "CablePort2")> _
    <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort2 As AssemblyOutput

    <AssemblyOutputAttribute(4, "CablePort3")> _
    <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort3 As AssemblyOutput

#End Region

#Region "Aspects"

    ''' <summary>
    ''' Every solid made in ConstructOutputs is stored in this aspect's Outputs collection under a
    ''' fixed name.
    ''' </summary>
    <AspectAttribute("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

#End Region

#Region "Functions"
    ''' <summary>
    ''' Declared without a return type, so the matrix comes back as Object and every caller converts
    ''' it to Matrix4X4 with CType. The rotation comes from a unit quaternion, which keeps the 3x3
    ''' part orthonormal for any angles, and the translation fills the fourth column. With all
    ''' angles zero, w = 1 and x = y = z = 0, which gives the identity.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        'Get the tranformation matrix from the translation vector and
        'Euler angles (x - roll, y - pitch, z - yaw) vector.

        Dim sinPitch, cosPitch, sinYaw As Double
        ' sinPitch and cosPitch are the sine and cosine of half the pitch, sinYaw and cosYaw of half the yaw, and sinRoll
        ' and cosRoll of half the roll. Example: a pitch of π/2 with no roll or yaw gives sinPitch = cosPitch =
        ' 0.7071, so x = z = 0 and y = w = 0.7071.
        sinPitch = Math.Sin(eulerAngles.Y / 2)
        cosPitch = Math.Cos(eulerAngles.Y / 2)
        sinYaw = Math.Sin(eulerAngles.Z / 2)
        Dim cosYaw As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinRoll As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosRoll As Double = Math.Cos(eulerAngles.X / 2)

        ' Products shared by several quaternion terms below, computed once.
        Dim cosPitchCosYaw As Double = cosPitch * cosYaw
        Dim sinPitchSinYaw As Double = sinPitch * sinYaw

        'Imaginary parts of the quaternion
        Dim x As Double = sinRoll * cosPitchCosYaw - cosRoll * sinPitchSinYaw
        Dim y As Double = cosRoll * sinPitch * cosYaw + sinRoll * cosPitch * sinYaw
        Dim z As Double = cosRoll * cosPitch * sinYaw - sinRoll * sinPitch * cosYaw
        'Real part of the quaternion
        Dim w As Double = cosRoll * cosPitchCosYaw + sinRoll * sinPitchSinYaw

        ' Values are written in column order: indices 0 to 3 hold the image of local X, 4 to 7 of
        ' Y, 8 to 11 of Z, 12 to 14 the translation, and 15 is 1. Example with yaw π and no roll
        ' or pitch: w = 0 and z = 1, so index 0 becomes -1 and index 1 becomes 0, meaning local X
        ' now points along -X.
        Dim matrix As Matrix4X4 = New Matrix4X4
        'First column
        matrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        matrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        matrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        matrix.SetIndexValue(3, 0)
        'Second column
        matrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        matrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        matrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        matrix.SetIndexValue(7, 0)
        'Third column
        matrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        matrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        matrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        matrix.SetIndexValue(11, 0)
        'Fourth column
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)
        Return matrix
    End Function

#End Region

    ''' <summary>
    ''' Every solid is built the same way. A profile or primitive is made around the local origin,
    ''' and a piece matrix from GetTransformationMatrix is composed with a parent frame (m2 for the
    ''' LED and the end cones, m4 or m5 for the brackets) and then with m1. The result is applied
    ''' with Transform before the solid is stored by name. Most pieces are skipped when the
    ''' dimension that sets their thickness or depth is not positive.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' The helper is used only for its Create primitives. Each piece resets its active
            ' matrix first, so placement comes only from the explicit Transform call.
            Dim Helper As SymbolGeometryHelper = New SymbolGeometryHelper

            ' Position vector to be used in all geometry creation operations.
            Dim translate As Vector = New Vector(0, 0, 0)
            Dim eulerAngles As Vector = New Vector(0, 0, 0)

            ' m1 is the outer frame, m2 the LED frame, m3 the per-piece matrix, and m4 and m5 the
            ' frames of the two ceiling brackets.
            Dim m1 As Matrix4X4 = New Matrix4X4
            Dim m2 As Matrix4X4 = New Matrix4X4
            Dim m3 As Matrix4X4 = New Matrix4X4
            Dim m4 As Matrix4X4 = New Matrix4X4
            Dim m5 As Matrix4X4 = New Matrix4X4

            Dim g1, g2, g3 As Geometry3d
            Dim points As Collection(Of Position)
            Dim pts As List(Of Position)

            '''''''''''<START> LED --> Misc modeling's
            'Creating LED Base cover

            translate = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            ' Zero translation and zero angles give the identity, so the multiplications by m1
            ' below leave each matrix unchanged.
            m1 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            ' The LED frame is dropped by DimCMHeight - DimCPHeight (0.205232 - 0.08382 = 0.121412
            ' with defaults) and rolled by DimLEDRotAngle about X. Every LED piece and both end
            ' cones are placed relative to it.
            translate = New Vector(0, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            eulerAngles = New Vector(DimLEDRotAngle.Value, 0, 0)
            m2 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
            '(1) To create the lower LED body portion-------
            If ((DimHeight.Value * 0.4) > 0.0) Then
                translate = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value)
                ' A pitch of +π/2 turns local X to -Z and local Z to +X. The projection along
                ' local X therefore runs downward from the translated point, and the long side of
                ' the profile lies along X.
                eulerAngles = New Vector(0.0, 1.5707963267948966, 0.0)
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                ' m3 is composed first with the LED frame m2 and then with the identity m1. Every
                ' piece below repeats this order with its own parent frame.
                m3 = m2 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                ' Rectangle in the local YZ plane, closed by repeating the first point. Its
                ' half-widths are 0.8 DimBMGap1 and 0.55 DimBMGap2, so with defaults it spans
                ' 0.08128 across Y and 0.579755 along X once rotated.
                points.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                points.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                points.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, DimBMGap2.Value * 1.1 / 2, False))
                points.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, DimBMGap2.Value * 1.1 / 2, False))
                points.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))

                ' Extruded 0.4 DimHeight. With defaults the top sits at -0.08382 + 0.112268 =
                ' 0.028448 and the bottom at -0.0164592, which is exactly the top of the centre
                ' band.
                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimHeight.Value * 0.4, True)
                g1.Transform(m3)
                ' Assigning to a named output stores the solid. Each name is written at most once
                ' per run, and a skipped piece leaves its name unset.
                SimplePhysical.Outputs("LEDBody1") = g1
            End If
            '(2) To create the Center LED body portion-------
            If ((DimHeight.Value * 0.3) > 0.0) Then
                ' The top sits at -DimCPHeight + 0.6 DimHeight. Extruding 0.3 DimHeight downward
                ' ends at -DimCPHeight + 0.3 DimHeight, where the lens band starts; with defaults
                ' that is -0.0164592 down to -0.0501396.
                translate = New Vector(0, 0, -DimCPHeight.Value + (DimHeight.Value * 0.6))
                eulerAngles = New Vector(0.0, 1.5707963267948966, 0.0)
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m2 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                ' Uses DimWidth across Y and 1.13 DimBMGap2 along X, slightly longer than the 1.1
                ' factor of the lower body.
                points.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                points.Add(New Position(0, DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                points.Add(New Position(0, DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                points.Add(New Position(0, -DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                points.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimHeight.Value * 0.3, True)
                g1.Transform(m3)
                SimplePhysical.Outputs("LEDBody2") = g1
            End If
            '(3) Creating LED lense lower portion-------, This is the LED Lense
            If ((DimHeight.Value * 0.1) > 0.0) Then
                translate = New Vector(0, 0, -DimCPHeight.Value + (DimHeight.Value * 0.2))
                ' A pitch of -π/2 turns local X to +Z, so unlike the bands above this one extrudes
                ' upward. It runs from -DimCPHeight + 0.2 DimHeight to -DimCPHeight + 0.3
                ' DimHeight and meets the underside of the centre band.
                eulerAngles = New Vector(0.0, -1.5707963267948966, 0.0)
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m2 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                ' Profile is DimLEDWidth by DimLEDLength, both full extents centred on the origin.
                points.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                points.Add(New Position(0, DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                points.Add(New Position(0, DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                points.Add(New Position(0, -DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                points.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), DimHeight.Value * 0.1, True)
                g1.Transform(m3)
                SimplePhysical.Outputs("LEDCover1") = g1
            End If
            '(4) Creating LED lense Upper portion-------
            Dim flag As Boolean = True
            ' Unlike the three pieces above, no positive-height test guards this one. The -0.1
            ' DimHeight shift in Y moves the revolution axis, which sits at local Y = 0.1
            ' DimHeight, onto Y = 0. The Z value puts that axis at the lens band's bottom face.
            translate = New Vector(0, -(DimHeight.Value * 0.1), (-DimCPHeight.Value + DimHeight.Value * 0.2))
            eulerAngles = New Vector(0.0, 1.5707963267948966, 0.0)
            m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
            m3 = m2 * m3
            m3 = m1 * m3
            Helper.SetActiveMatrix(New Matrix4X4())

            points = New Collection(Of Position)
            ' Rectangle 0.2 DimHeight across and 0.8 DimLEDLength long. Its edge at Y = 0.1
            ' DimHeight lies on the revolution axis.
            points.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
            points.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, (DimLEDLength.Value * 0.8) / 2))
            points.Add(New Position(0, (DimHeight.Value * 0.2) / 2, (DimLEDLength.Value * 0.8) / 2))
            points.Add(New Position(0, (DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
            points.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))

            ' Sweeping the rectangle by π about a local Z axis through its edge gives a half
            ' cylinder of radius 0.2 DimHeight. The π/2 pitch then lays that axis along X.
            g1 = New Revolution3d(New LineString3d(points), New Vector(0, 0, 1), New Position(0, (DimHeight.Value * 0.1), 0), Math.PI, True)
            g1.Transform(m3)
            SimplePhysical.Outputs("LEDCover2") = g1
            '''''''''''<END> LED

            '''''''''''<START> Cable Ports
            'Port 1
            Dim cpFlage As Boolean = True
            ' Yaw π turns this cone's local X to -X, so it faces the opposite way from the
            ' unrotated cone built next at -DimLength/2.
            translate = New Vector((DimLength.Value / 2), 0, 0)
            eulerAngles = New Vector((0.0), (0.0), (Math.PI))
            m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
            m3 = m2 * m3
            m3 = m1 * m3
            Helper.SetActiveMatrix(New Matrix4X4())

            ' The sizes come from DimBMGap1. The value (DimLength - 1.1 DimBMGap2) / 2 equals the
            ' gap from the end of the lower body to the cone position: with defaults (0.658876 -
            ' 0.579755) / 2 = 0.0395605, the same as 0.329438 - 0.2898775.
            g1 = Helper.CreateEccentricCone(OccurrenceConnection, (DimBMGap1.Value * 0.5) / 2, DimBMGap1.Value * 0.6 / 2, (DimLength.Value - (DimBMGap2.Value * 1.1)) / 2, 0)
            g1.Transform(m3)
            SimplePhysical.Outputs("Port1") = g1

            'Port 2
            Dim cpFlage2 As Boolean = True
            translate = New Vector((-DimLength.Value / 2), 0, 0)
            eulerAngles = New Vector((0.0), (0.0), (0.0))
            m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
            m3 = m2 * m3
            m3 = m1 * m3
            Helper.SetActiveMatrix(New Matrix4X4())

            ' Same cone as port 1, but unrotated and placed at -DimLength/2.
            g1 = Helper.CreateEccentricCone(OccurrenceConnection, (DimBMGap1.Value * 0.5) / 2, DimBMGap1.Value * 0.6 / 2, (DimLength.Value - (DimBMGap2.Value * 1.1)) / 2, 0)
            g1.Transform(m3)
            SimplePhysical.Outputs("Port2") = g1
            '''''''''''<END> Cable Ports

            '''''''''''<START> Ceiling Mount
            translate = New Vector((DimCMGap.Value / 2), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((DimSwivelAngle.Value), (0.0), (0.0))
            m4 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            'To create the Bolthole A
            If ((DimBracketThk.Value) > 0.0) Then
                translate = New Vector((0.0), 0, (DimCMHeight.Value - DimCPHeight.Value))
                eulerAngles = New Vector((0.0), (Math.PI / 2), (0.0))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m4 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                g1 = Helper.CreateCylinder(OccurrenceConnection, 0.00482600000, DimBracketThk.Value)
                g1.Transform(m3)
                SimplePhysical.Outputs("BoltholeA") = g1
            End If

            'To create the Chamfered Plate A
            If ((DimBracketThk.Value * 2.0) > 0.0) Then
                translate = New Vector((-DimBracketMtGap.Value), 0, (-DimBracketThk.Value + (DimCMHeight.Value - DimCPHeight.Value)))
                eulerAngles = New Vector((Math.PI), (0.0), (0.0))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m4 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                ' Trapezoid tapering from ±0.58 DimBMGap1 to ±0.3 DimBMGap1 over half the LED drop
                ' minus the bracket thickness; with defaults 0.121412 × 0.5 - 0.00508 = 0.055626.
                points.Add(New Position(0, DimBMGap1.Value * 0.58, 0.0))
                points.Add(New Position(0, -DimBMGap1.Value * 0.58, 0.0))
                points.Add(New Position(0, -DimBMGap1.Value * 0.3, (((DimCMHeight.Value - DimCPHeight.Value) * 0.5) - DimBracketThk.Value)))
                points.Add(New Position(0, DimBMGap1.Value * 0.3, (((DimCMHeight.Value - DimCPHeight.Value) * 0.5) - DimBracketThk.Value)))
                points.Add(New Position(0, (DimBMGap1.Value * 0.58), 0))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimBracketThk.Value * 2.0), True)
                g1.Transform(m3)
                SimplePhysical.Outputs("ChamPlateA") = g1
            End If

            'To create the Chamfered Plate A2
            If ((DimBracketThk.Value * 2.0) > 0.0) Then
                ' Same flip and offset as plate A but at the frame's own Z level. It has a wider
                ' ±0.65 DimBMGap1 base and tapers over half the LED drop toward negative Z.
                translate = New Vector((-DimBracketMtGap.Value), 0, 0.0)
                eulerAngles = New Vector((Math.PI), (0.0), (0.0))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m4 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                points.Add(New Position(0, DimBMGap1.Value * 0.65, 0.0))
                points.Add(New Position(0, -DimBMGap1.Value * 0.65, 0.0))
                points.Add(New Position(0, -DimBMGap1.Value * 0.3, (-(DimCMHeight.Value - DimCPHeight.Value) * 0.5)))
                points.Add(New Position(0, DimBMGap1.Value * 0.3, (-(DimCMHeight.Value - DimCPHeight.Value) * 0.5)))
                points.Add(New Position(0, DimBMGap1.Value * 0.65, 0))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimBracketThk.Value * 2.0), True)
                g1.Transform(m3)
                SimplePhysical.Outputs("ChamPlateA2") = g1
            End If

            'To Create the Circular Plate
            If ((DimBracketThk.Value * 2.0) > 0.0) Then
                translate = New Vector((-DimBracketMtGap.Value), 0, 0.0)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m4 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                ' Disc of diameter 1.3 DimBMGap1 (0.06604 with defaults) and twice the bracket
                ' thickness, placed at the same point as plate A2.
                g1 = Helper.CreateCylinder(OccurrenceConnection, (DimBMGap1.Value * 1.3) / 2, (DimBracketThk.Value * 2.0))
                g1.Transform(m3)
                SimplePhysical.Outputs("CircPlateA") = g1
            End If

            'To create the Mount Plate A1
            If ((DimBracketMtGap.Value * 1.25) > 0.0) Then
                translate = New Vector((DimBracketMtGap.Value * 0.25), 0, (DimCMHeight.Value - DimCPHeight.Value))
                eulerAngles = New Vector(0, 0, (Math.PI))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m4 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                ' Thin trapezoid, ±0.6 DimBMGap1 tapering to ±0.58 DimBMGap1 over one bracket
                ' thickness downward.
                points.Add(New Position(0, (DimBMGap1.Value * 0.6), (0.0)))
                points.Add(New Position(0, -(DimBMGap1.Value * 0.6), (0.0)))
                points.Add(New Position(0, -(DimBMGap1.Value * 0.58), -(DimBracketThk.Value)))
                points.Add(New Position(0, (DimBMGap1.Value * 0.58), -(DimBracketThk.Value)))
                points.Add(New Position(0, (DimBMGap1.Value * 0.6), (0.0)))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimBracketMtGap.Value * 1.25), True)
                g1.Transform(m3)
                SimplePhysical.Outputs("MountPlateA1") = g1
            End If

            'To create the Mount Plate A2
            If ((DimBracketThk.Value) > 0.0) Then
                ' Triangular gusset whose three corners repeat the first to close the outline. The
                ' π/2 yaw turns its one-thickness extrusion toward +Y, and the -DimBracketThk/2
                ' shift in Y centres it on the frame.
                translate = New Vector((-DimBracketMtGap.Value + (DimBracketThk.Value * 2.0)), (-DimBracketThk.Value / 2), -DimBracketThk.Value + (DimCMHeight.Value - DimCPHeight.Value))
                eulerAngles = New Vector((0.0), (0.0), (Math.PI / 2))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m4 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                points.Add(New Position(0, (0.0), (0.0)))
                points.Add(New Position(0, -DimBracketMtGap.Value * 0.5, (0.0)))
                ' The legs run 0.5 DimBracketMtGap across local Y and 0.4 of the LED drop downward
                ' in Z.
                points.Add(New Position(0, (0.0), (-(DimCMHeight.Value - DimCPHeight.Value) * 0.4)))
                points.Add(New Position(0, (0.0), (0.0)))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimBracketThk.Value), True)
                g1.Transform(m3)
                SimplePhysical.Outputs("MountPlateA2") = g1
            End If

            ' Bracket B's frame sits at -DimCMGap/2 with roll -DimSwivelAngle and yaw π. The yaw
            ' turns local X to -X, so offsets such as -DimBracketMtGap again point toward the
            ' centre. With zero swivel, bracket B is bracket A turned half a turn about the
            ' vertical axis through the origin.
            translate = New Vector(((-DimCMGap.Value / 2)), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((-DimSwivelAngle.Value), (0.0), (Math.PI))
            m5 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            'To create the Bolthole B
            If ((DimBracketThk.Value) > 0.0) Then
                translate = New Vector(0, 0, (DimCMHeight.Value - DimCPHeight.Value))
                eulerAngles = New Vector((0.0), (Math.PI / 2), (0.0))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m5 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                g1 = Helper.CreateCylinder(OccurrenceConnection, 0.00482600000, DimBracketThk.Value)
                g1.Transform(m3)
                SimplePhysical.Outputs("BoltholeB") = g1
            End If

            'To create the Chamfered Plate B
            If ((DimBracketThk.Value * 2.0) > 0.0) Then
                translate = New Vector((-DimBracketMtGap.Value), 0, (-DimBracketThk.Value + (DimCMHeight.Value - DimCPHeight.Value)))
                eulerAngles = New Vector((Math.PI), (0.0), (0.0))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m5 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                points.Add(New Position(0, DimBMGap1.Value * 0.58, 0.0))
                points.Add(New Position(0, -DimBMGap1.Value * 0.58, 0.0))
                points.Add(New Position(0, -DimBMGap1.Value * 0.3, (((DimCMHeight.Value - DimCPHeight.Value) * 0.5) - DimBracketThk.Value)))
                points.Add(New Position(0, DimBMGap1.Value * 0.3, (((DimCMHeight.Value - DimCPHeight.Value) * 0.5) - DimBracketThk.Value)))
                points.Add(New Position(0, DimBMGap1.Value * 0.58, 0.0))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimBracketThk.Value * 2.0), True)
                g1.Transform(m3)
                SimplePhysical.Outputs("ChamPlateB") = g1
            End If

            'To create the Chamfered Plate B2
            If ((DimBracketThk.Value * 2.0) > 0.0) Then
                translate = New Vector((-DimBracketMtGap.Value), 0, 0.0)
                eulerAngles = New Vector((Math.PI), (0.0), (0.0))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m5 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                points.Add(New Position(0, DimBMGap1.Value * 0.65, 0.0))
                points.Add(New Position(0, -DimBMGap1.Value * 0.65, 0.0))
                points.Add(New Position(0, -DimBMGap1.Value * 0.3, (-(DimCMHeight.Value - DimCPHeight.Value) * 0.5)))
                points.Add(New Position(0, DimBMGap1.Value * 0.3, (-(DimCMHeight.Value - DimCPHeight.Value) * 0.5)))
                points.Add(New Position(0, DimBMGap1.Value * 0.65, 0.0))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimBracketThk.Value * 2.0), True)
                g1.Transform(m3)
                SimplePhysical.Outputs("ChamPlateB2") = g1
            End If

            'To Create the Circular Plate B
            If ((DimBracketThk.Value * 2.0) > 0.0) Then
                translate = New Vector((-DimBracketMtGap.Value), 0, 0.0)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m5 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                g1 = Helper.CreateCylinder(OccurrenceConnection, (DimBMGap1.Value * 1.3) / 2, (DimBracketThk.Value * 2.0))
                g1.Transform(m3)
                SimplePhysical.Outputs("CircPlateB") = g1
            End If


            'To create the Mount Plate B1
            If ((DimBracketMtGap.Value * 1.25) > 0.0) Then
                ' As for plate A1, the extrusion runs from 0.25 DimBracketMtGap back to
                ' -DimBracketMtGap in the bracket's local X.
                translate = New Vector((DimBracketMtGap.Value * 0.25), 0, (DimCMHeight.Value - DimCPHeight.Value))
                eulerAngles = New Vector(0, 0, (Math.PI))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m5 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                points.Add(New Position(0, (DimBMGap1.Value * 0.6), (0.0)))
                points.Add(New Position(0, -(DimBMGap1.Value * 0.6), (0.0)))
                points.Add(New Position(0, -(DimBMGap1.Value * 0.58), -(DimBracketThk.Value)))
                points.Add(New Position(0, (DimBMGap1.Value * 0.58), -(DimBracketThk.Value)))
                points.Add(New Position(0, (DimBMGap1.Value * 0.6), (0.0)))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimBracketMtGap.Value * 1.25), True)
                g1.Transform(m3)
                SimplePhysical.Outputs("MountPlateB1") = g1
            End If

            'To create the Mount Plate B2
            If ((DimBracketThk.Value) > 0.0) Then
                translate = New Vector((-DimBracketMtGap.Value + (DimBracketThk.Value * 2.0)), (-DimBracketThk.Value / 2), (-DimBracketThk.Value + (DimCMHeight.Value - DimCPHeight.Value)))
                eulerAngles = New Vector((0.0), (0.0), (Math.PI / 2))
                m3 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
                m3 = m5 * m3
                m3 = m1 * m3
                Helper.SetActiveMatrix(New Matrix4X4())

                points = New Collection(Of Position)
                points.Add(New Position(0, (0.0), (0.0)))
                points.Add(New Position(0, -DimBracketMtGap.Value * 0.5, (0.0)))
                points.Add(New Position(0, (0.0), (-(DimCMHeight.Value - DimCPHeight.Value) * 0.4)))
                points.Add(New Position(0, (0.0), (0.0)))

                g1 = New Projection3d(New LineString3d(points), New Vector(1, 0, 0), (DimBracketThk.Value), True)
                g1.Transform(m3)
                SimplePhysical.Outputs("MountPlateB2") = g1
            End If
            '''''''''''<END> Cable Port Witch Bracket Mount


            '''''''''''<START> Body Mount
            translate = New Vector((0.0), (0.0), (0.0))
            eulerAngles = New Vector((0.0), (0.0), (0.0))
            ' From here to the end of the try block, m1, m2, m4 and m5 are only rebuilt from the
            ' same inputs used earlier, and no further solid is stored.
            m1 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector((0.0), (0.0), (-(DimCMHeight.Value - DimCPHeight.Value)))
            eulerAngles = New Vector((DimLEDRotAngle.Value), (0.0), (0.0))
            m2 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            '''''''''''<END> Body Mount

            '''''''''''<START> Ceiling Mount

            ''''Zero index
            translate = New Vector((DimCMGap.Value / 2), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((DimSwivelAngle.Value), (0.0), (0.0))
            m4 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector(((-DimCMGap.Value / 2)), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((-DimSwivelAngle.Value), (0.0), (Math.PI))
            m5 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            ''''CP1 Index
            translate = New Vector((0.0), (0.0), (0.0))
            eulerAngles = New Vector((0.0), (0.0), (0.0))
            m1 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector((0.0), (0.0), (-(DimCMHeight.Value - DimCPHeight.Value)))
            eulerAngles = New Vector((DimLEDRotAngle.Value), (0.0), (0.0))
            m2 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector((DimCMGap.Value / 2), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((DimSwivelAngle.Value), (0.0), (0.0))
            m4 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector(((-DimCMGap.Value / 2)), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((-DimSwivelAngle.Value), (0.0), (Math.PI))
            m5 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            ''''CP2 Index
            translate = New Vector((0.0), (0.0), (0.0))
            eulerAngles = New Vector((0.0), (0.0), (0.0))
            m1 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector((0.0), (0.0), (-(DimCMHeight.Value - DimCPHeight.Value)))
            eulerAngles = New Vector((DimLEDRotAngle.Value), (0.0), (0.0))
            m2 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector((DimCMGap.Value / 2), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((DimSwivelAngle.Value), (0.0), (0.0))
            m4 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector(((-DimCMGap.Value / 2)), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((-DimSwivelAngle.Value), (0.0), (Math.PI))
            m5 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            ''''CP1 Index
            translate = New Vector((0.0), (0.0), (0.0))
            eulerAngles = New Vector((0.0), (0.0), (0.0))
            m1 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector((0.0), (0.0), (-(DimCMHeight.Value - DimCPHeight.Value)))
            eulerAngles = New Vector((DimLEDRotAngle.Value), (0.0), (0.0))
            m2 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector((DimCMGap.Value / 2), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((DimSwivelAngle.Value), (0.0), (0.0))
            m4 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector(((-DimCMGap.Value / 2)), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((-DimSwivelAngle.Value), (0.0), (Math.PI))
            m5 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            ''''CP2 Index
            translate = New Vector((0.0), (0.0), (0.0))
            eulerAngles = New Vector((0.0), (0.0), (0.0))
            m1 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector((0.0), (0.0), (-(DimCMHeight.Value - DimCPHeight.Value)))
            eulerAngles = New Vector((DimLEDRotAngle.Value), (0.0), (0.0))
            m2 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector((DimCMGap.Value / 2), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((DimSwivelAngle.Value), (0.0), (0.0))
            m4 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)

            translate = New Vector(((-DimCMGap.Value / 2)), 0, (-DimCMHeight.Value + DimCPHeight.Value))
            eulerAngles = New Vector((-DimSwivelAngle.Value), (0.0), (Math.PI))
            m5 = CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
            '''''''''''<END> Ceiling Mount

        Catch ex As Exception
            ' A bare Throw keeps the original stack trace; solids stored before the failure are
            ' not removed here.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Update the Assembly Content according to user inputs.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' Every output follows one rule: nothing happens once the user has deleted it, a missing
        ' object is created, and an existing one is re-placed only while the user has not taken
        ' over its behaviour. It may then be deleted on its own only in that user-controlled case.
        ' _equipment must be set first because port creation reads it.
        Try
            '' 'Assign to the class variable _equipment.
            _equipment = CType(Me.Occurrence, Equipment)

            'Check if DatumPoint1 exists and has not been deleted by the user in the model. 
            'If yes, create a datum and associate it to DatumPoint1 outut.
            If (Not DatumPoint1.HasBeenDeletedByUser) Then
                If (DatumPoint1.Output Is Nothing) Then
                    'Create the origin datum point 
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf (Not IsBehaviorControlledByUser(DatumPoint1.Output)) Then
                   'Evaluate the origin datum point 
                   EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Read after creation or evaluation, so a newly created object takes the flag from
                ' its own state.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'Check if CablePort1 exists and has not been deleted by the user in the model. 
            'If yes, create a CablePort and associate it to CablePort1 output.
            If (Not CablePort1.HasBeenDeletedByUser) Then
                If (CablePort1.Output Is Nothing) Then
                    'Create the cable port1 
                    CablePort1.Output = CreateCablePort1()
                ElseIf (Not IsBehaviorControlledByUser(CablePort1.Output)) Then
                    'Evaluate the cable port1 
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            'Check if CablePort2 exists and has not been deleted by the user in the model. 
            'If yes, create a CablePort and associate it to CablePort2 output.
            If (Not CablePort2.HasBeenDeletedByUser) Then
                If (CablePort2.Output Is Nothing) Then
                    'Create the cable port2 
                    CablePort2.Output = CreateCablePort2()
                ElseIf (Not IsBehaviorControlledByUser(CablePort2.Output)) Then
                    'Evaluate the cable port2 
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            'Check if CablePort3 exists and has not been deleted by the user in the model. 
            'If yes, create a CablePort and associate it to CablePort3 output.
            If (Not CablePort3.HasBeenDeletedByUser) Then
                If (CablePort3.Output Is Nothing) Then
                    'Create the cable port3 
                    CablePort3.Output = CreateCablePort3()
                ElseIf (Not IsBehaviorControlledByUser(CablePort3.Output)) Then
                    'Evaluate the cable port3 
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If
            ' Passes the occurrence to the ICustomWeightCG implementation at the end of the class,
            ' after the datum and ports are updated.
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            ' Rethrows the original exception; outputs already handled in this run keep their
            ' updates.
            Throw
        End Try
    End Sub

#Region "CablePort1"
    ''' <summary>
    ''' Creates the Output cable port with index 1.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' The port is bound to the equipment and labelled with the part's number and index 1. Its
        ' placement then comes from the same routine used for later updates, so creation and
        ' re-evaluation give the same position.
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Updates the Output cable port associated via creation to CablePort1 output
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = businessObject
        ' The placement type is set on every evaluation, not only at creation.
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        ' Position coming in to the Geometry helper is taken from
        ' the version of the part definition that is in the catalog.
        Dim translate As Vector = New Vector((DimLength.Value / 2), 0, (-DimCMHeight.Value + DimCPHeight.Value))
        Dim eulerAngles As Vector = New Vector((0.0), (0.0), (0.0))
        ' Premultiplying by the occurrence matrix turns the local frame into model coordinates.
        ' Origin gives the port location, and XAxis gives the normal, here the equipment's own X
        ' direction.
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis
    End Sub
#End Region


#Region "CablePort2"
    ''' <summary>
    ''' Creates the Output cable port with index 2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        ' Same pattern as port 1, using index 2.
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = Me.CablePort2.Output
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Updates the Output cable port associated via creation to CablePort2 output
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = businessObject
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        ' Position coming in to the Geometry helper is taken from
        ' the version of the part definition that is in the catalog.
        Dim translate As Vector = New Vector((-DimLength.Value / 2), 0, (-DimCMHeight.Value + DimCPHeight.Value))
        ' Yaw π flips the normal: as traced in GetTransformationMatrix, local X becomes -X, so
        ' port 2 faces away from port 1 at the opposite end.
        Dim eulerAngles As Vector = New Vector((0.0), (0.0), (Math.PI))
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis
    End Sub
#End Region


#Region "CablePort3"
    ''' <summary>
    ''' Creates the Output cable port with index 3.
    ''' </summary>
    Private Function CreateCablePort3() As BusinessObject
        ' Same pattern as port 1, using index 3.
        Dim cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = Me.CablePort3.Output
        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort3(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Updates the Output cable port associated via creation to CablePort3 output
    ''' </summary>
    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = businessObject
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        ' Position coming in to the Geometry helper is taken from
        ' the version of the part definition that is in the catalog.
        Dim translate As Vector = New Vector((0.0), (-(Math.Sin(DimLEDRotAngle.Value) * (DimHeight.Value - DimCPHeight.Value))), (-(DimCMHeight.Value - DimCPHeight.Value)) + (Math.Cos(DimLEDRotAngle.Value) * (DimHeight.Value - DimCPHeight.Value)))
        ' With a = 0 this is pitch -π/2 and yaw π/2, giving quaternion x = 0.5, y = -0.5, z = 0.5,
        ' w = 0.5. The first column is then (0, 0, 1), so the normal points up. Subtracting
        ' DimLEDRotAngle from the pitch turns the normal as the LED angle changes.
        Dim eulerAngles As Vector = New Vector((0.0), (-1.5707963267948966 - DimLEDRotAngle.Value), (1.5707963267948966))
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translate, eulerAngles), Matrix4X4)
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis
    End Sub
#End Region


#Region "DatumPoint1"
    ''' <summary>
    ''' Creates the Output datum point
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim origin As Position = New Position(0, 0, 0)
        ' Creates a datum shape named DatumPoint1 at the local origin. It is then positioned
        ' through EvaluateDatumPoint1, so creation and later updates share one rule.
        Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), origin, False)
        Dim businessObject As BusinessObject = datumShape
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Updates the Output datum point associated via creation to DatumPoint1 output
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPoint As GenericShape = businessObject
        Dim origin As Position = New Position(0, 0, 0)
        ' Re-pinned to the parent's origin on each evaluation, so after every run the datum sits
        ' at (0, 0, 0) in the equipment's frame.
        SetChildPositonRelativeToParent(datumPoint, origin)
    End Sub
#End Region

    ''' <summary>
    ''' Returns the arc tan for a given double value
    ''' </summary>
    ''' <param name="d">The double value</param>
    Private Function ArcTan(ByVal d As Double) As Double
        ' Result is in radians, within (-π/2, π/2).
        Return Math.Atan(d)
    End Function
#Region "Piping Ports"
    ''' <summary>
    ''' Holds a flat set of values taken from a piping port definition.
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
        ''' Every field is read from the given definition at construction; nothing in the class
        ''' updates them afterwards.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Flange projection and seating depth are kept only when the termination class equals
            ' 5; for every other class both are zeroed. The combined
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth fields are copied
            ' regardless of class.
            If (pipePortDef.TerminationClass = 5) Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            ' Flow direction is converted with CInt and then widened into the Long field.
            Me.FlowDirection = CInt(pipePortDef.FlowDirection)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal diameter is split into its numeric size and its unit text.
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
#End Region

#Region "Weight and CG Calculation"
    ''' <summary>
    ''' Called by EvaluateAssembly with the occurrence as its final step, after the datum and all
    ''' three ports are updated.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub
#End Region

End Class
