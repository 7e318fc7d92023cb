' Builds a parametric equipment symbol for a ceiling-mounted LED fixture. ConstructOutputs draws
' the solid shapes into the physical aspect, and EvaluateAssembly creates or refreshes a datum
' point and three cable ports on the placed equipment. Every shape and cable port is positioned by
' a 4x4 matrix from GetTransformationMatrix, which turns a translation and X/Y/Z Euler angles into
' a rotation plus translation. The LED parts share one frame that drops by DimCMHeight minus
' DimCPHeight and rotates by DimLEDRotAngle about X. Each of the two brackets has its own frame at
' plus or minus half DimCMGap that swivels about X. Port positions repeat the same offsets but are
' multiplied by the equipment's placement matrix, and EvaluateAssembly sets the shared _equipment
' field before any port method runs.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Common.Middle.Plant
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle


''' <summary>
''' Inputs are bound by index: the catalog part is at 1, then fourteen dimensions at 2 to 15, each
''' with its default as the last attribute argument. The class implements ICustomWeightCG, and
''' EvaluateAssembly also calls its EvaluateWeightCG directly after the ports are done.
''' </summary>
<CacheOptionAttribute(CacheOptionType.IfPhysicalChanges), VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class PLLA_OCW : Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' The occurrence cast to Equipment. It is assigned at the start of EvaluateAssembly and read
    ''' by every Create and Evaluate port method for the part number, the system and the placement
    ''' matrix, so those methods must not run before it is set.
    ''' </summary>
    Private _equipment As Equipment

    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Drives the small cross-section sizes: the LEDBody1 footprint width (1.6 times it), both
    ''' end-cone radii, and most bracket plate widths.
    ''' </summary>
    <InputDouble(2, "DimBMGap1", "Body Mount Gap 1", 0.0508)> _
    Public DimBMGap1 As InputDouble

    ''' <summary>
    ''' Sets the LED body lengths (1.1 and 1.13 times it), and together with DimLength it sets the
    ''' end-cone height.
    ''' </summary>
    <InputDouble(3, "DimBMGap2", "Body Mount Gap 2", 0.52705)> _
    Public DimBMGap2 As InputDouble

    ''' <summary>
    ''' Places the bracket arm plates at -DimBracketMtGap along X in each bracket frame, and sets
    ''' the mounting plate length (1.25 times it) and the gusset leg (0.5 times it).
    ''' </summary>
    <InputDouble(4, "DimBracketMtGap", "Bracket Mount Gap", 0.04572)> _
    Public DimBracketMtGap As InputDouble

    ''' <summary>
    ''' Plate thickness. Most bracket parts are skipped when it is zero or negative.
    ''' </summary>
    <InputDouble(5, "DimBracketThk", "Bracket Thickness", 0.00508)> _
    Public DimBracketThk As InputDouble

    ''' <summary>
    ''' The two bracket frames sit at plus and minus half of this along X; with the default that is
    ''' ±0.361315.
    ''' </summary>
    <InputDouble(6, "DimCMGap", "Ceiling Mount Gap", 0.72263)> _
    Public DimCMGap As InputDouble

    ''' <summary>
    ''' DimCMHeight minus DimCPHeight is the drop from the symbol origin to the line about which the
    ''' LED rotates and the brackets swivel. With the defaults it is 0.205232 - 0.08382 = 0.121412.
    ''' </summary>
    <InputDouble(7, "DimCMHeight", "Ceiling Mount Height", 0.205232)> _
    Public DimCMHeight As InputDouble

    ''' <summary>
    ''' Besides the drop above, it fixes where the LED layers start, and together with DimHeight it
    ''' sets the height of cable port 3.
    ''' </summary>
    <InputDouble(8, "DimCPHeight", "Conduit Port Height", 0.08382)> _
    Public DimCPHeight As InputDouble

    ''' <summary>
    ''' Total body depth. The three LED layers use 0.4, 0.3 and 0.1 of it, and the half-cylinder
    ''' cover uses 0.2 of it as its radius.
    ''' </summary>
    <InputDouble(9, "DimHeight", "Height", 0.112268)> _
    Public DimHeight As InputDouble

    ''' <summary>
    ''' DimLEDLength and DimLEDWidth size only the two LED cover parts.
    ''' </summary>
    <InputDouble(10, "DimLEDLength", "LED Length", 0.6096)> _
    Public DimLEDLength As InputDouble

    ''' <summary>
    ''' Both angle inputs are used as radians, because they feed Math.Sin, Math.Cos and the Euler
    ''' angles of GetTransformationMatrix directly.
    ''' </summary>
    <InputDouble(11, "DimLEDRotAngle", "LED Rotation Angle", 0)> _
    Public DimLEDRotAngle As InputDouble

    <InputDouble(12, "DimLEDWidth", "LED Width", 0.150622)> _
    Public DimLEDWidth As InputDouble

    ''' <summary>
    ''' Overall length along X. The end cones reach ±DimLength/2, and cable ports 1 and 2 sit there.
    ''' </summary>
    <InputDouble(13, "DimLength", "Length", 0.658876)> _
    Public DimLength As InputDouble

    ''' <summary>
    ''' Bracket A swivels by this angle about X, and bracket B by its negative.
    ''' </summary>
    <InputDouble(14, "DimSwivelAngle", "Swivel Angle", 0)> _
    Public DimSwivelAngle As InputDouble

    ''' <summary>
    ''' Used only for the footprint width of LEDBody2.
    ''' </summary>
    <InputDouble(15, "DimWidth", "Width", 0.17526)> _
    Public DimWidth As InputDouble

    ''' <summary>
    ''' Output indices 1 to 4 are the datum point and the three cable ports handled in
    ''' EvaluateAssembly; the solid shapes go into SimplePhysical instead.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.DontCreateChangeOrRemove)> _
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.DontCreateChangeRemoveIfUnchanged)> _
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.DontCreateChangeRemoveIfUnchanged)> _
    Public CablePort2 As AssemblyOutput

    <AssemblyOutput(4, "CablePort3")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.DontCreateChangeRemoveIfUnchanged)> _
    Public CablePort3 As AssemblyOutput

    ''' <summary>
    ''' Holds the named shapes written in ConstructOutputs. Several of them are written only when
    ''' their size input is positive, so the set of outputs varies with the inputs.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition


    ''' <summary>
    ''' Converts Euler angles (X, Y, Z, in radians) to a unit quaternion from half-angle sines and
    ''' cosines, then expands it into a rotation in indices 0-10 and puts the translation in 12-14,
    ''' with 15 set to 1. Indices 0-2, 4-6 and 8-10 are where the local X, Y and Z axes end up. The
    ''' function has no declared return type, so callers receive Object, and the port methods cast
    ''' the result back to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim sinB As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cosB As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sinH As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cosH As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sinA As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cosA As Double = System.Math.Cos(eulerAngles.X / 2)

        Dim cosBcosH As Double = cosB * cosH
        Dim sinBsinH As Double = sinB * sinH
        ' Quaternion components of the combined rotation; A, B and H are the half-angle parts of
        ' the X, Y and Z angles. Zero angles give x = y = z = 0 and w = 1, which is the identity
        ' rotation.
        Dim x As Double = sinA * cosBcosH - cosA * sinBsinH
        Dim y As Double = cosA * sinB * cosH + sinA * cosB * sinH
        Dim z As Double = cosA * cosB * sinH - sinA * sinB * cosH
        Dim w As Double = cosA * cosBcosH + sinA * sinBsinH

        Dim GBXform As New Matrix4X4
        ' Example (0, 0, π): sinH = 1 and cosH = 0, so x = y = 0, z = 1 and w = 0. Index 0 becomes
        ' -1, index 5 becomes -1 and index 10 becomes 1, a half turn about Z that sends local X to
        ' -X. For (0, π/2, 0), y = w = √2/2, and index 2 becomes -1, so local X maps to -Z.
        GBXform.SetIndexValue(0, w * w + x * x - y * y - z * z)
        GBXform.SetIndexValue(1, 2.0 * x * y + 2.0 * w * z)
        GBXform.SetIndexValue(2, 2.0 * x * z - 2.0 * w * y)
        GBXform.SetIndexValue(3, 0.0)
        GBXform.SetIndexValue(4, 2.0 * x * y - 2.0 * w * z)
        GBXform.SetIndexValue(5, w * w - x * x + y * y - z * z)
        GBXform.SetIndexValue(6, 2.0 * y * z + 2.0 * w * x)
        GBXform.SetIndexValue(7, 0.0)
        GBXform.SetIndexValue(8, 2.0 * x * z + 2.0 * w * y)
        GBXform.SetIndexValue(9, 2.0 * y * z - 2.0 * w * x)
        GBXform.SetIndexValue(10, w * w - x * x - y * y + z * z)
        GBXform.SetIndexValue(11, 0.0)
        ' The translation is applied after the rotation, so a shape's local origin lands exactly
        ' on the translation point.
        GBXform.SetIndexValue(12, translation.X)
        GBXform.SetIndexValue(13, translation.Y)
        GBXform.SetIndexValue(14, translation.Z)
        GBXform.SetIndexValue(15, 1.0)

        Return GBXform
    End Function

    ''' <summary>
    ''' Builds each solid as a local profile or primitive, composes its placement as L_Matrix *
    ''' (frame * part matrix), transforms the shape in place and stores it under a name in
    ''' SimplePhysical.Outputs. The frames used are R_Matrix for the LED parts and bracketAMatrix or
    ''' bracketBMatrix for the bracket parts. A part whose size input is zero or negative is
    ''' skipped, and its output is left unset.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim symbolGeometryHelper As SymbolGeometryHelper
            symbolGeometryHelper = New SymbolGeometryHelper
            Dim oGeom3d As Geometry3d
            Dim oCPs As Collection(Of Position)
            Dim C_Matrix As Matrix4X4
            Dim L_Matrix As Matrix4X4
            Dim R_Matrix As Matrix4X4
            Dim bracketAMatrix As Matrix4X4
            Dim translationVec As Vector
            Dim rotationVec As Vector

            C_Matrix = New Matrix4X4
            L_Matrix = New Matrix4X4
            R_Matrix = New Matrix4X4
            translationVec = New Vector(0, 0, 0)
            rotationVec = New Vector(0, 0, 0)
            ' Zero translation and zero angles yield the identity, so every L_Matrix * ... step
            ' below leaves its matrix unchanged.
            L_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            ' LED frame: drop by DimCMHeight - DimCPHeight, then rotate by DimLEDRotAngle about X.
            ' Points on this frame's X axis are not moved by that rotation, so the end cones and
            ' cable ports 1 and 2 stay put at any LED angle.
            translationVec = New Vector(0, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimLEDRotAngle.Value, 0, 0)
            R_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            ' The three stacked body layers take 0.4, 0.3 and 0.1 of DimHeight, and each layer is
            ' skipped when DimHeight is zero or negative.
            If CBool(0.4 * DimHeight.Value > 0) Then
                translationVec = New Vector(0, 0, (-DimCPHeight.Value + DimHeight.Value))
                ' Rotating π/2 about Y sends the profile's local X extrusion to -Z, so this layer
                ' hangs down from its translation. With the defaults it starts at z = -0.08382 +
                ' 0.112268 = 0.028448 in the LED frame and runs 0.0449072 down to -0.0164592.
                rotationVec = New Vector(0, Math.PI / 2, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                ' The part matrix sits inside R_Matrix, so offsets like the one above are measured
                ' in the LED frame before the drop and the LED rotation are applied.
                C_Matrix = R_Matrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                ' The helper's active matrix is reset before every part; the shape is then placed
                ' only through the Transform call with C_Matrix.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                ' The profile lies in the local YZ plane and is closed by repeating its first
                ' point. With the defaults it is 0.08128 wide (1.6 × 0.0508) and 0.579755 long
                ' (1.1 × 0.52705).
                oCPs.Add(New Position(0, -DimBMGap1.Value * 1.6 / 2, -DimBMGap2.Value * 1.1 / 2, False))
                oCPs.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, -DimBMGap2.Value * 1.1 / 2, False))
                oCPs.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, DimBMGap2.Value * 1.1 / 2, False))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 1.6 / 2, DimBMGap2.Value * 1.1 / 2, False))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 1.6 / 2, -DimBMGap2.Value * 1.1 / 2, False))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimHeight.Value * 0.4, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("LEDBody1") = oGeom3d
            End If
            If CBool(0.3 * DimHeight.Value > 0) Then
                ' Starts where LEDBody1 ends, at -DimCPHeight + 0.6 × DimHeight, which is
                ' -0.0164592 by default, and extends 0.0336804 down to -0.0501396.
                translationVec = New Vector(0, 0, (-DimCPHeight.Value + DimHeight.Value * 0.6))
                rotationVec = New Vector(0, Math.PI / 2, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = R_Matrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                ' The footprint is DimWidth wide and 1.13 × DimBMGap2 long, slightly longer than
                ' LEDBody1.
                oCPs.Add(New Position(0, -DimWidth.Value / 2, -DimBMGap2.Value * 1.13 / 2, False))
                oCPs.Add(New Position(0, DimWidth.Value / 2, -DimBMGap2.Value * 1.13 / 2, False))
                oCPs.Add(New Position(0, DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                oCPs.Add(New Position(0, -DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                oCPs.Add(New Position(0, -DimWidth.Value / 2, -DimBMGap2.Value * 1.13 / 2, False))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimHeight.Value * 0.3, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("LEDBody2") = oGeom3d
            End If
            If CBool(0.1 * DimHeight.Value > 0) Then
                translationVec = New Vector(0, 0, (-DimCPHeight.Value + DimHeight.Value * 0.2))
                ' The negative Y rotation sends this extrusion to +Z instead. The cover starts 0.2
                ' × DimHeight above -DimCPHeight (-0.0613664 by default) and rises 0.0112268 to
                ' -0.0501396, meeting the lower face of LEDBody2. The three layers together span
                ' 0.8 × DimHeight.
                rotationVec = New Vector(0, -Math.PI / 2, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = R_Matrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                oCPs.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                oCPs.Add(New Position(0, DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                oCPs.Add(New Position(0, DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                oCPs.Add(New Position(0, -DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                oCPs.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimHeight.Value * 0.1, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("LEDCover1") = oGeom3d
            End If
            ' Half-cylinder under the cover. The rectangle spans ±0.1 × DimHeight in Y and ±0.4 ×
            ' DimLEDLength in Z, and it is swept half a turn about an axis along its +Y edge,
            ' giving a radius of 0.2 × DimHeight (0.0224536) and a length of 0.48768 by default.
            ' The -0.1 × DimHeight Y offset moves that axis back to Y = 0, and the π/2 Y rotation
            ' lays it along X at the cover's lower face.
            translationVec = New Vector(0, -DimHeight.Value * 0.1, (-DimCPHeight.Value + DimHeight.Value * 0.2))
            rotationVec = New Vector(0, Math.PI / 2, 0)
            C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            C_Matrix = R_Matrix * C_Matrix
            C_Matrix = L_Matrix * C_Matrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
            oCPs.Add(New Position(0, -DimHeight.Value * 0.2 / 2, -DimLEDLength.Value * 0.8 / 2))
            oCPs.Add(New Position(0, -DimHeight.Value * 0.2 / 2, DimLEDLength.Value * 0.8 / 2))
            oCPs.Add(New Position(0, DimHeight.Value * 0.2 / 2, DimLEDLength.Value * 0.8 / 2))
            oCPs.Add(New Position(0, DimHeight.Value * 0.2 / 2, -DimLEDLength.Value * 0.8 / 2))
            oCPs.Add(New Position(0, -DimHeight.Value * 0.2 / 2, -DimLEDLength.Value * 0.8 / 2))
            oGeom3d = New Revolution3d(New LineString3d(oCPs), New Vector(0, 0, 1), New Position(0, DimHeight.Value * 0.1, 0), Math.PI, True)
            oGeom3d.Transform(C_Matrix)
            SimplePhysical.Outputs("LEDCover2") = oGeom3d

            ' End cones: Port1 sits at +DimLength/2 turned half a turn about Z, while Port2 sits
            ' at -DimLength/2 unturned, so the two cones are mirror images in X.
            translationVec = New Vector(DimLength.Value / 2, 0, 0)
            rotationVec = New Vector(0, 0, Math.PI)
            C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            C_Matrix = R_Matrix * C_Matrix
            C_Matrix = L_Matrix * C_Matrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            ' The cone fills the gap between the end of LEDBody1 and DimLength/2. With the
            ' defaults the height is (0.658876 - 0.579755) / 2 = 0.0395605, and 0.2898775 +
            ' 0.0395605 = 0.329438 = DimLength/2. The radii are 0.25 and 0.3 of DimBMGap1 (0.0127
            ' and 0.01524).
            Dim edRadiusOfCone As Double = DimBMGap1.Value * 0.6 / 2
            Dim edBottomRadiusOfCone As Double = DimBMGap1.Value * 0.5 / 2
            Dim edHeightOfCone As Double = (DimLength.Value - DimBMGap2.Value * 1.1) / 2
            oGeom3d = symbolGeometryHelper.CreateEccentricCone(Me.OccurrenceConnection, edBottomRadiusOfCone, edRadiusOfCone, edHeightOfCone, 0)
            oGeom3d.Transform(C_Matrix)
            SimplePhysical.Outputs("Port1") = oGeom3d

            translationVec = New Vector(-DimLength.Value / 2, 0, 0)
            rotationVec = New Vector(0, 0, 0)
            C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            C_Matrix = R_Matrix * C_Matrix
            C_Matrix = L_Matrix * C_Matrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            edRadiusOfCone = DimBMGap1.Value * 0.6 / 2
            edBottomRadiusOfCone = DimBMGap1.Value * 0.5 / 2
            edHeightOfCone = (DimLength.Value - DimBMGap2.Value * 1.1) / 2
            oGeom3d = symbolGeometryHelper.CreateEccentricCone(Me.OccurrenceConnection, edBottomRadiusOfCone, edRadiusOfCone, edHeightOfCone, 0)
            oGeom3d.Transform(C_Matrix)
            SimplePhysical.Outputs("Port2") = oGeom3d
            ' Bracket A frame: it sits at +DimCMGap/2 with the same drop as the LED frame and
            ' swivels about X. The parts below add DimCMHeight - DimCPHeight back in Z, so at zero
            ' swivel the top of the bracket reaches the symbol's z = 0.
            translationVec = New Vector(DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimSwivelAngle.Value, 0, 0)
            bracketAMatrix = GetTransformationMatrix(translationVec, rotationVec)
            If CBool(DimBracketThk.Value > 0) Then
                ' The bolt hole sits at the top of the bracket, at symbol height zero when the
                ' swivel is zero.
                translationVec = New Vector(0, 0, DimCMHeight.Value - DimCPHeight.Value)
                rotationVec = New Vector(0, Math.PI / 2, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketAMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius is a fixed value not driven by any input, and the length is
                ' DimBracketThk.
                oGeom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, 0.0048259999999999996, DimBracketThk.Value)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("BoltholeA") = oGeom3d
            End If
            ' Testing DimBracketThk * 2 > 0 is the same as testing DimBracketThk > 0. This is the
            ' upper arm: the half turn about X makes the profile's +Z point down. It starts
            ' DimBracketThk below the top and narrows from ±0.58 to ±0.3 × DimBMGap1, ending
            ' exactly halfway down the drop (0.060706 above the frame origin by default).
            If CBool(DimBracketThk.Value * 2 > 0) Then
                translationVec = New Vector(-DimBracketMtGap.Value, 0, (-DimBracketThk.Value + (DimCMHeight.Value - DimCPHeight.Value)))
                rotationVec = New Vector(Math.PI, 0, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketAMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.58, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.58, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.3, (DimCMHeight.Value - DimCPHeight.Value) * 0.5 - DimBracketThk.Value))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.3, (DimCMHeight.Value - DimCPHeight.Value) * 0.5 - DimBracketThk.Value))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.58, 0))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimBracketThk.Value * 2, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("ChamPlateA") = oGeom3d
            End If
            ' Lower arm: the same X flip is applied, so it narrows from ±0.65 × DimBMGap1 at the
            ' frame origin to ±0.3 × DimBMGap1 at half the drop, where it meets the upper arm.
            If CBool(DimBracketThk.Value * 2 > 0) Then
                translationVec = New Vector(-DimBracketMtGap.Value, 0, 0)
                rotationVec = New Vector(Math.PI, 0, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketAMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.65, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.65, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.3, -(DimCMHeight.Value - DimCPHeight.Value) * 0.5))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.3, -(DimCMHeight.Value - DimCPHeight.Value) * 0.5))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.65, 0))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimBracketThk.Value * 2, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("ChamPlateA2") = oGeom3d
            End If
            ' Round boss at the pivot. Its radius of 0.65 × DimBMGap1 matches the lower arm's
            ' width at the origin, and its length of 2 × DimBracketThk matches the arm plates.
            If CBool(DimBracketThk.Value * 2 > 0) Then
                translationVec = New Vector(-DimBracketMtGap.Value, 0, 0)
                rotationVec = New Vector(0, 0, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketAMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oGeom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimBMGap1.Value * 1.3 / 2, DimBracketThk.Value * 2)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("CircPlateA") = oGeom3d
            End If
            ' Top mounting plate. The half turn about Z sends its extrusion to -X, so it runs 1.25
            ' × DimBracketMtGap, from +0.25 × to -1 × DimBracketMtGap (0.01143 to -0.04572 by
            ' default). Its profile drops DimBracketThk to where the upper arm starts, and the
            ' plate is skipped when DimBracketMtGap is zero or negative.
            If CBool(DimBracketMtGap.Value * 1.25 > 0) Then
                translationVec = New Vector(DimBracketMtGap.Value * 0.25, 0, (DimCMHeight.Value - DimCPHeight.Value))
                rotationVec = New Vector(0, 0, Math.PI)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketAMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.6, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.6, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.58, -DimBracketThk.Value))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.58, -DimBracketThk.Value))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.6, 0))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimBracketMtGap.Value * 1.25, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("MountPlateA1") = oGeom3d
            End If
            If CBool(DimBracketThk.Value > 0) Then
                ' Gusset: a right triangle turned a quarter turn about Z, so its local X thickness
                ' runs along +Y and its -0.5 × DimBracketMtGap leg points toward +X. It sits just
                ' inside the arm plates at x = -DimBracketMtGap + 2 × DimBracketThk, and the
                ' -DimBracketThk/2 Y offset centres its thickness on Y = 0.
                translationVec = New Vector(-DimBracketMtGap.Value + DimBracketThk.Value * 2, (-DimBracketThk.Value / 2), (-DimBracketThk.Value + (DimCMHeight.Value - DimCPHeight.Value)))
                rotationVec = New Vector(0, 0, Math.PI / 2)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketAMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                oCPs.Add(New Position(0, 0, 0))
                oCPs.Add(New Position(0, -DimBracketMtGap.Value * 0.5, 0))
                oCPs.Add(New Position(0, 0, -(DimCMHeight.Value - DimCPHeight.Value) * 0.4))
                oCPs.Add(New Position(0, 0, 0))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("MountPlateA2") = oGeom3d
            End If

            ' Bracket B frame: it sits at -DimCMGap/2, swivels by the negated angle and is turned
            ' half a turn about Z, so the same part code yields bracket A's mirror image.
            translationVec = New Vector(-DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(-DimSwivelAngle.Value, 0, Math.PI)
            Dim bracketBMatrix As Matrix4X4 = GetTransformationMatrix(translationVec, rotationVec)
            ' Bracket B repeats bracket A part for part in the bracketBMatrix frame; a change to one
            ' bracket must be made to both to keep them matching.
            If CBool(DimBracketThk.Value > 0) Then
                translationVec = New Vector(0, 0, DimCMHeight.Value - DimCPHeight.Value)
                rotationVec = New Vector(0, Math.PI / 2, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketBMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oGeom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, 0.0048259999999999996, DimBracketThk.Value)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("BoltholeB") = oGeom3d
            End If
            If CBool(DimBracketThk.Value * 2 > 0) Then
                translationVec = New Vector(-DimBracketMtGap.Value, 0, (-DimBracketThk.Value + (DimCMHeight.Value - DimCPHeight.Value)))
                rotationVec = New Vector(Math.PI, 0, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketBMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.58, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.58, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.3, (DimCMHeight.Value - DimCPHeight.Value) * 0.5 - DimBracketThk.Value))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.3, (DimCMHeight.Value - DimCPHeight.Value) * 0.5 - DimBracketThk.Value))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.58, 0))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimBracketThk.Value * 2, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("ChamPlateB") = oGeom3d
            End If
            If CBool(DimBracketThk.Value * 2 > 0) Then
                translationVec = New Vector(-DimBracketMtGap.Value, 0, 0)
                rotationVec = New Vector(Math.PI, 0, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketBMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.65, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.65, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.3, -(DimCMHeight.Value - DimCPHeight.Value) * 0.5))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.3, -(DimCMHeight.Value - DimCPHeight.Value) * 0.5))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.65, 0))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimBracketThk.Value * 2, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("ChamPlateB2") = oGeom3d
            End If
            If CBool(DimBracketThk.Value * 2 > 0) Then
                translationVec = New Vector(-DimBracketMtGap.Value, 0, 0)
                rotationVec = New Vector(0, 0, 0)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketBMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oGeom3d = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimBMGap1.Value * 1.3 / 2, DimBracketThk.Value * 2)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("CircPlateB") = oGeom3d
            End If
            If CBool(DimBracketMtGap.Value * 1.25 > 0) Then
                translationVec = New Vector(DimBracketMtGap.Value * 0.25, 0, (DimCMHeight.Value - DimCPHeight.Value))
                rotationVec = New Vector(0, 0, Math.PI)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketBMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.6, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.6, 0))
                oCPs.Add(New Position(0, -DimBMGap1.Value * 0.58, -DimBracketThk.Value))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.58, -DimBracketThk.Value))
                oCPs.Add(New Position(0, DimBMGap1.Value * 0.6, 0))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimBracketMtGap.Value * 1.25, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("MountPlateB1") = oGeom3d
            End If
            If CBool(DimBracketThk.Value > 0) Then
                translationVec = New Vector(-DimBracketMtGap.Value + DimBracketThk.Value * 2, (-DimBracketThk.Value / 2), (-DimBracketThk.Value + (DimCMHeight.Value - DimCPHeight.Value)))
                rotationVec = New Vector(0, 0, Math.PI / 2)
                C_Matrix = GetTransformationMatrix(translationVec, rotationVec)
                C_Matrix = bracketBMatrix * C_Matrix
                C_Matrix = L_Matrix * C_Matrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                oCPs = New Collection(Of Global.Ingr.SP3D.Common.Middle.Position)
                oCPs.Add(New Position(0, 0, 0))
                oCPs.Add(New Position(0, -DimBracketMtGap.Value * 0.5, 0))
                oCPs.Add(New Position(0, 0, -(DimCMHeight.Value - DimCPHeight.Value) * 0.4))
                oCPs.Add(New Position(0, 0, 0))
                oGeom3d = New Projection3d(New LineString3d(oCPs), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeom3d.Transform(C_Matrix)
                SimplePhysical.Outputs("MountPlateB2") = oGeom3d
            End If
            ' Rebuilds the identity frame, the LED frame and both bracket frames from the current
            ' inputs, using the same translations and angles as above.
            translationVec = New Vector(0, 0, 0)
            rotationVec = New Vector(0, 0, 0)
            L_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(0, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimLEDRotAngle.Value, 0, 0)
            R_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimSwivelAngle.Value, 0, 0)
            bracketAMatrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(-DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(-DimSwivelAngle.Value, 0, Math.PI)
            bracketBMatrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(0, 0, 0)
            rotationVec = New Vector(0, 0, 0)
            L_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(0, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimLEDRotAngle.Value, 0, 0)
            R_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimSwivelAngle.Value, 0, 0)
            bracketAMatrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(-DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(-DimSwivelAngle.Value, 0, Math.PI)
            bracketBMatrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(0, 0, 0)
            rotationVec = New Vector(0, 0, 0)
            L_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(0, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimLEDRotAngle.Value, 0, 0)
            R_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimSwivelAngle.Value, 0, 0)
            bracketAMatrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(-DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(-DimSwivelAngle.Value, 0, Math.PI)
            bracketBMatrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(0, 0, 0)
            rotationVec = New Vector(0, 0, 0)
            L_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(0, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimLEDRotAngle.Value, 0, 0)
            R_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimSwivelAngle.Value, 0, 0)
            bracketAMatrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(-DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(-DimSwivelAngle.Value, 0, Math.PI)
            bracketBMatrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(0, 0, 0)
            rotationVec = New Vector(0, 0, 0)
            L_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(0, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimLEDRotAngle.Value, 0, 0)
            R_Matrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(DimSwivelAngle.Value, 0, 0)
            bracketAMatrix = GetTransformationMatrix(translationVec, rotationVec)
            translationVec = New Vector(-DimCMGap.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
            rotationVec = New Vector(-DimSwivelAngle.Value, 0, Math.PI)
            bracketBMatrix = GetTransformationMatrix(translationVec, rotationVec)
        Catch ex As Exception
            ' Throw with no argument rethrows the same exception with its stack trace intact.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Handles the four outputs in turn. An output the user deleted is left alone, a missing output
    ''' is created, and an existing one is re-evaluated unless the user has taken control of its
    ''' behaviour. The weight and CG method is called last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try

            ' An occurrence that is not Equipment makes CType throw here, before any output is
            ' touched.
            _equipment = CType(Occurrence, Equipment)

            'Datum Point
            If DatumPoint1.HasBeenDeletedByUser Then
            Else
                ' A one-line If with Else If: create the output when it is missing; otherwise
                ' recompute it only when its behaviour is not user-controlled.
                If DatumPoint1.Output Is Nothing Then DatumPoint1.Output = CreateDatumPoint1() Else If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then EvaluateDatumPoint1(DatumPoint1.Output)
                ' Only outputs the user has taken control of can be deleted on their own.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            'WireWay Port
            ' CablePort1
            If CablePort1.HasBeenDeletedByUser Then
            Else
                If CablePort1.Output Is Nothing Then CablePort1.Output = CreateCablePort1() Else If Not IsBehaviorControlledByUser(CablePort1.Output) Then EvaluateCablePort1(CablePort1.Output)
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' CablePort2
            If CablePort2.HasBeenDeletedByUser Then
            Else
                If CablePort2.Output Is Nothing Then CablePort2.Output = CreateCablePort2() Else If Not IsBehaviorControlledByUser(CablePort2.Output) Then EvaluateCablePort2(CablePort2.Output)
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            ' CablePort3
            If CablePort3.HasBeenDeletedByUser Then
            Else
                If CablePort3.Output Is Nothing Then CablePort3.Output = CreateCablePort3() Else If Not IsBehaviorControlledByUser(CablePort3.Output) Then EvaluateCablePort3(CablePort3.Output)
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If

            'Evaluate Weight, CG
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "Ports"

    ''' <summary>
    ''' Creates port number 1 on the equipment's part and system, then places it through
    ''' EvaluateCablePort1, so a new port and a refreshed one get the same placement.
    ''' </summary>
    Private Function CreateCablePort1() As Global.Ingr.SP3D.Common.Middle.BusinessObject

        'create CableWayPort object
        Dim cablePort As CablePort
        cablePort = New CablePort(_equipment.Part.PartNumber, 1, CType(_equipment, ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        EvaluateCablePort1(cablePort)
        Return cablePort
    End Function

    ''' <summary>
    ''' Places port 1 at (DimLength/2, 0, -(DimCMHeight - DimCPHeight)), the origin of the Port1
    ''' cone, with the normal along local +X. Multiplying by _equipment.Matrix puts Location and
    ''' NormalVector in the equipment's current placement.
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As Global.Ingr.SP3D.Common.Middle.BusinessObject)
        Dim cablePort As CablePort
        cablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.PointOnBoundingBoxFaceOrEdge

        'Place cableway port on the face
        Dim translationVec As Vector
        Dim rotationVec As Vector
        Dim C_Matrix As Matrix4X4


        translationVec = New Vector(DimLength.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
        rotationVec = New Vector(0, 0, 0)

        C_Matrix = _equipment.Matrix * CType(GetTransformationMatrix(translationVec, rotationVec), Matrix4X4)
        ' The matrix origin gives the port location, and its X axis (indices 0-2) gives the
        ' outward normal.
        cablePort.Location = C_Matrix.Origin
        cablePort.NormalVector = C_Matrix.XAxis

    End Sub

    Private Function CreateCablePort2() As Global.Ingr.SP3D.Common.Middle.BusinessObject

        'create CableWayPort object
        Dim cablePort As CablePort
        cablePort = New CablePort(_equipment.Part.PartNumber, 2, CType(_equipment, ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output

        EvaluateCablePort2(cablePort)
        Return cablePort
    End Function

    ''' <summary>
    ''' Mirrors port 1 at -DimLength/2; the half turn about Z flips the normal to -X, so it still
    ''' points away from the fixture.
    ''' </summary>
    Private Sub EvaluateCablePort2(businessObject As Global.Ingr.SP3D.Common.Middle.BusinessObject)
        Dim cablePort As CablePort
        cablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.PointOnBoundingBoxFaceOrEdge

        'Place cableway port on the face
        Dim translationVec As Vector
        Dim rotationVec As Vector
        Dim C_Matrix As Matrix4X4


        translationVec = New Vector(-DimLength.Value / 2, 0, -(DimCMHeight.Value - DimCPHeight.Value))
        rotationVec = New Vector(0, 0, Math.PI)

        C_Matrix = _equipment.Matrix * CType(GetTransformationMatrix(translationVec, rotationVec), Matrix4X4)
        cablePort.Location = C_Matrix.Origin
        cablePort.NormalVector = C_Matrix.XAxis

    End Sub

    Private Function CreateCablePort3() As Global.Ingr.SP3D.Common.Middle.BusinessObject

        'create CableWayPort object
        Dim cablePort As CablePort
        cablePort = New CablePort(_equipment.Part.PartNumber, 3, CType(_equipment, ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort3.Output

        EvaluateCablePort3(cablePort)
        Return cablePort
    End Function

    ''' <summary>
    ''' Places port 3 on the top face of LEDBody1 and keeps it there as the LED rotates. The point
    ''' at distance d = DimHeight - DimCPHeight above the rotation line is rotated by hand through a
    ''' = DimLEDRotAngle about X, giving (0, -sin a·d, -(DimCMHeight - DimCPHeight) + cos a·d).
    ''' </summary>
    Private Sub EvaluateCablePort3(businessObject As Global.Ingr.SP3D.Common.Middle.BusinessObject)
        Dim cablePort As CablePort
        cablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.PointOnBoundingBoxFaceOrEdge

        'Place cableway port on the face
        Dim translationVec As Vector
        Dim rotationVec As Vector
        Dim C_Matrix As Matrix4X4

        ' With the defaults and a = 0, d = 0.028448, so z = -0.121412 + 0.028448 = -0.092964,
        ' which is where ConstructOutputs puts the top of LEDBody1 after the LED drop.
        translationVec = New Vector(0, -Math.Sin(DimLEDRotAngle.Value) * (DimHeight.Value - DimCPHeight.Value), -(DimCMHeight.Value - DimCPHeight.Value) + Math.Cos(DimLEDRotAngle.Value) * (DimHeight.Value - DimCPHeight.Value))
        ' At a = 0 these angles give x = 0.5, y = -0.5, z = 0.5 and w = 0.5, and local X maps to
        ' (0, 0, 1), straight up. At a = π/2 local X maps to (0, -1, 0), which is the up direction
        ' rotated along with the LED.
        rotationVec = New Vector(0, ((-Math.PI / 2)) - DimLEDRotAngle.Value, Math.PI / 2)
        C_Matrix = _equipment.Matrix * CType(GetTransformationMatrix(translationVec, rotationVec), Matrix4X4)
        cablePort.Location = C_Matrix.Origin
        cablePort.NormalVector = C_Matrix.XAxis

    End Sub

#End Region

#Region "DatumPoint"


    ''' <summary>
    ''' Creates the datum shape in the structure aspect at the symbol origin, then runs the same
    ''' evaluation used on refresh.
    ''' </summary>
    Private Function CreateDatumPoint1() As Global.Ingr.SP3D.Common.Middle.BusinessObject

        'Create datum Point
        Dim position As Position
        position = New Position(0, 0, 0)
        Dim datumPoint As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Structure, AxisDirection.None, position, False)
        EvaluateDatumPoint1(datumPoint)
        Return datumPoint
    End Function
    ''' <summary>
    ''' Re-anchors the datum point at (0, 0, 0) relative to its parent on every evaluation, so it
    ''' stays on the equipment origin whatever the inputs are.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(businessObject As Global.Ingr.SP3D.Common.Middle.BusinessObject)
        Dim datumPoint As GenericShape
        datumPoint = CType(businessObject, GenericShape)
        Dim position As Position
        position = New Position(0, 0, 0)
        ' Adjust position to input parameters
        SetChildPositonRelativeToParent(datumPoint, position)
    End Sub

#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' Wrapper over Math.Atan; the result is in radians, between -π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region

#Region "Weight & CG Interface"
    ' ----------------------------------------
    ' Base and Operating Weight & CG reporting
    ' ----------------------------------------
    Public Sub EvaluateWeightCG(businessObject As Global.Ingr.SP3D.Common.Middle.BusinessObject) Implements Global.Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region

    ''' <summary>
    ''' Flat record of a PipePortDef's values, filled once in the constructor.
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
        ''' Every property is read through With, so passing Nothing fails with a
        ''' NullReferenceException on the first member access.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            With pipePortDef
                EndPractice = .EndPractice
                EndPreparation = .EndPreparation
                EndStandard = .EndStandard
                FlangeOrHubOutsideDiameter = .FlangeOrHubOutsideDiameter
                FlangeOrHubThickness = .FlangeOrHubThickness
                FlangeOrMechanicalGrooveWidth = .FlangeOrMechanicalGrooveWidth
                FlangeProjectionOrSocketOffset = .FlangeProjectionOrSocketOffset
                ' FlangeProjection and SeatingDepth keep the definition's values only when
                ' TerminationClass is 5 and are 0 otherwise. FlangeProjectionOrSocketOffset and
                ' SeatingOrGrooveOrSocketDepth are always copied as they are.
                If .TerminationClass = 5 Then
                    FlangeProjection = .FlangeProjectionOrSocketOffset
                    SeatingDepth = .SeatingOrGrooveOrSocketDepth
                Else
                    FlangeProjection = 0
                    SeatingDepth = 0
                End If
                FlowDirection = .FlowDirection
                ID = .Id
                LinerThicknessAtFaceOfFlange = .LinerThicknessAtFaceOfFlange
                LinerThicknessAtInsideDiameter = .LinerThicknessAtInsideDiameter
                ' The NPD is split into its numeric size and its unit text.
                NPD = .NPD.Size
                NPDUnitType = .NPD.Units
                PipingInsideDiameter = .PipingInsideDiameter
                PipingOutsideDiameter = .PipingOutsideDiameter
                PipingPointBasis = .PipingPointBasis
                PortIndex = .PortIndex
                PressureRating = .PressureRating
                RaisedFaceOrSocketDiameter = .RaisedFaceOrSocketDiameter
                RatingPractice = .RatingPractice
                ReinforcedWallThickness = .ReinforcedWallThickness
                SchedulePractice = .SchedulePractice
                ScheduleThickness = .ScheduleThickness
                SeatingOrGrooveOrSocketDepth = .SeatingOrGrooveOrSocketDepth
                TerminationClass = .TerminationClass
                TerminationSubClass = .TerminationSubClass
                WallThicknessOrGrooveSetback = .WallThicknessOrGrooveSetback
            End With
        End Sub

    End Class

End Class
