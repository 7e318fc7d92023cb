' Defines a parametric equipment symbol. ConstructOutputs turns thirteen numeric inputs into
' solids: a body that turns about X, two body brackets with nuts, two fixed ceiling-mount brackets
' with bolts and nuts, and two cones at the ends. EvaluateAssembly creates or refreshes a datum
' point and three cable ports. Every piece is placed by GetTransformationMatrix, which turns a
' translation and three angles into a 4×4 matrix; a piece's local matrix is chained with a group
' frame and, for body-mounted pieces, with the body frame. The port methods read the _equipment
' field, so EvaluateAssembly stores the occurrence before any port is touched, and the port
' positions repeat the body swivel with explicit Sin and Cos terms.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
''' <summary>
''' Assembly definition for one catalogue item; the physical aspect's solids are assigned by string
''' key inside ConstructOutputs, while the four declared AssemblyOutput fields are maintained by
''' EvaluateAssembly.
''' </summary>
<CacheOption(CacheOptionType.Cached)> _
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class MLLA_OCS

    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Occurrence captured at the start of EvaluateAssembly; the CreateCablePortN and
    ''' EvaluateCablePortN methods read its Part.PartNumber and Matrix, so calling them before it is
    ''' set raises a null reference error.
    ''' </summary>
    Dim _equipment As Equipment

#Region "Aspects"
    ''' <summary>
    ''' Aspect that receives every solid made in ConstructOutputs, each under its own string key
    ''' such as NutA1 or LEDBody2.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition
#End Region

#Region "Inputs"

    ''' <summary>
    ''' Catalogue part input at index 1; the numeric inputs below take indexes 2 through 14, one per
    ''' field.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Base size for most small features: body bracket plates span 1.6 times it, ceiling-mount
    ''' plates 1.2 times it, body nuts sit at plus and minus half of it in Y, LEDBody1 is 1.6 times
    ''' it wide, and the end cones use 0.25 and 0.3 times it.
    ''' </summary>
    <InputDouble(2, "DimBMGap1", "Body Mount Gap 1", 0.0508)> _
    Public DimBMGap1 As InputDouble

    ''' <summary>
    ''' Sets the body length: LEDBody1 spans 1.1 times it and LEDBody2 1.13 times it, and the end
    ''' cones fill the rest of DimLength beyond 1.1 times it.
    ''' </summary>
    <InputDouble(3, "DimBMGap2", "Body Mount Gap 2", 0.52705)> _
    Public DimBMGap2 As InputDouble

    ''' <summary>
    ''' Offsets every bracket piece: the body bracket frames sit DimCMGap/2 minus this value from
    ''' the centre, flat plates are half this value long, and curve plates bend about an axis a
    ''' quarter of this value away.
    ''' </summary>
    <InputDouble(4, "DimBracketMtGap", "Bracket Mount Gap", 0.07112)> _
    Public DimBracketMtGap As InputDouble

    ''' <summary>
    ''' Thickness of the bracket, chamfer and curve plates; when it is not greater than zero the
    ''' chamfer and flat plates are skipped, but curve plates, nuts and bolts are still drawn.
    ''' </summary>
    <InputDouble(5, "DimBracketThk", "Bracket Thickness", 0.00508)> _
    Public DimBracketThk As InputDouble

    ''' <summary>
    ''' Distance between the two ceiling-mount frames, which sit at plus and minus half of it on X;
    ''' with the default 0.66929 each frame is 0.334645 from the centre.
    ''' </summary>
    <InputDouble(6, "DimCMGap", "Ceiling Mount Gap", 0.66929)> _
    Public DimCMGap As InputDouble

    ''' <summary>
    ''' Read only through the difference DimCMHeight minus DimHeight, called the drop in these
    ''' comments; with defaults the drop is 0.166878 - 0.112268 = 0.05461, and half of it, 0.027305,
    ''' lowers the body and bracket frames.
    ''' </summary>
    <InputDouble(7, "DimCMHeight", "Ceiling Mount Height", 0.166878)> _
    Public DimCMHeight As InputDouble

    ''' <summary>
    ''' Sets how far the conduit-port frame sits below the body frame (DimHeight minus this value);
    ''' the LED pieces are offset by minus this value inside that frame, so it cancels out of their
    ''' heights and only moves the cones and ports 1 and 2.
    ''' </summary>
    <InputDouble(8, "DimCPHeight", "Conduit Port Height", 0.08382)> _
    Public DimCPHeight As InputDouble

    ''' <summary>
    ''' Overall body height: LEDBody1, LEDBody2 and LEDCover1 are 0.4, 0.3 and 0.1 of it thick, and
    ''' LEDCover2 has radius 0.2 of it; defaults give 0.0449072, 0.0336804, 0.0112268 and 0.0224536.
    ''' </summary>
    <InputDouble(9, "DimHeight", "Height", 0.112268)> _
    Public DimHeight As InputDouble

    ''' <summary>
    ''' Length of LEDCover1's rectangle; LEDCover2 uses 0.8 of it, 0.48768 with the default 0.6096.
    ''' </summary>
    <InputDouble(10, "DimLEDLength", "LED Length", 0.6096)> _
    Public DimLEDLength As InputDouble

    ''' <summary>
    ''' Width of LEDCover1's rectangle along Y, spanning plus and minus half of it.
    ''' </summary>
    <InputDouble(11, "DimLEDWidth", "LED Width", 0.150622)> _
    Public DimLEDWidth As InputDouble

    ''' <summary>
    ''' End-to-end length: both cones and cable ports 1 and 2 sit at plus and minus half of it on X,
    ''' 0.329438 with the default.
    ''' </summary>
    <InputDouble(12, "DimLength", "Length", 0.658876)> _
    Public DimLength As InputDouble

    ''' <summary>
    ''' Body rotation about X, passed straight to Sin and Cos and to the angle half-angles, so it is
    ''' in radians; it turns mtxBody and all three cable ports but no ceiling-mount piece.
    ''' </summary>
    <InputDouble(13, "DimSwivelAngle", "Swivel Angle", 0)> _
    Public DimSwivelAngle As InputDouble

    ''' <summary>
    ''' Width of LEDBody2 along Y; no other piece reads it.
    ''' </summary>
    <InputDouble(14, "DimWidth", "Width", 0.17526)> _
    Public DimWidth As InputDouble

#End Region

#Region "Outputs"

    ''' <summary>
    ''' Reference point kept at the occurrence origin by CreateDatumPoint1 and EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.NotSet)> _
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Cable port at +DimLength/2 whose normal is its placement's X axis; made by CreateCablePort1
    ''' and refreshed by EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.NXYZ)> _
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Cable port at -DimLength/2; its placement has a half turn about Z, so its normal points
    ''' opposite to CablePort1's.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.NXYZ)> _
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' Cable port below the body centre whose direction follows DimSwivelAngle; see
    ''' EvaluateCablePort3.
    ''' </summary>
    <AssemblyOutput(4, "CablePort3")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.NXYZ)> _
    Public CablePort3 As AssemblyOutput

#End Region

#Region "STD Methods"
    ''' <summary>
    ''' Builds a placement matrix. The three angles become a unit quaternion built from their
    ''' half-angles, the quaternion is expanded into the rotation held in elements 0 to 10, and the
    ''' translation goes in elements 12 to 14. Each angle turns about its own axis: X, Y, Z.
    ''' Declared without a return type, so it returns Object; ConstructOutputs assigns it to
    ''' Matrix4X4 variables and the port methods convert it with CType.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Only half-angles enter the quaternion; the labels bank, heading and attitude belong to
        ' Y, Z and X respectively.
        Dim sbh As Double = System.Math.Sin(eulerAngles.Y / 2) 'bank
        Dim cbh As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sa_2 As Double = System.Math.Sin(eulerAngles.Z / 2) 'heading
        Dim ca_2 As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sh As Double = System.Math.Sin(eulerAngles.X / 2) 'attitude
        Dim ch As Double = System.Math.Cos(eulerAngles.X / 2)

        ' Shared products reused by the x and w terms below.
        Dim chch As Double = cbh * ca_2
        Dim shsb As Double = sbh * sa_2

        ' Quaternion components; with all three angles zero they come out x = y = z = 0 and w = 1,
        ' which yields the identity rotation.
        Dim x As Double = sh * chch - ch * shsb
        Dim y As Double = ch * sbh * ca_2 + sh * cbh * sa_2
        Dim z As Double = ch * cbh * sa_2 - sh * sbh * ca_2
        Dim w As Double = ch * chch + sh * shsb

        ' Elements 3, 7 and 11 are zeroed and 15 is set to 1 below, giving an affine transform
        ' with no projective part.
        Dim retMatrix As New Matrix4X4

        ' Quaternion-to-rotation terms. Example: angles (0, 0, π) give z = 1 and w ≈ 0, so element
        ' 0 becomes -1, element 5 -1 and element 10 1, a half turn about Z that flips X and Y;
        ' every B-side frame and port 2 use this to mirror their A-side counterparts.
        retMatrix.SetIndexValue(0, (w * w + x * x - y * y - z * z))
        retMatrix.SetIndexValue(1, (2 * x * y + 2 * w * z))
        retMatrix.SetIndexValue(2, (2 * x * z - 2 * w * y))
        retMatrix.SetIndexValue(3, 0)
        retMatrix.SetIndexValue(4, (2 * x * y - 2 * w * z))
        retMatrix.SetIndexValue(5, (w * w - x * x + y * y - z * z))
        retMatrix.SetIndexValue(6, (2 * y * z + 2 * w * x))
        retMatrix.SetIndexValue(7, 0)
        retMatrix.SetIndexValue(8, (2 * x * z + 2 * w * y))
        retMatrix.SetIndexValue(9, (2 * y * z - 2 * w * x))
        retMatrix.SetIndexValue(10, (w * w - x * x - y * y + z * z))
        retMatrix.SetIndexValue(11, 0)
        ' Translation sits outside the rotation block, so points are turned about the local origin
        ' and then moved.
        retMatrix.SetIndexValue(12, translation.X)
        retMatrix.SetIndexValue(13, translation.Y)
        retMatrix.SetIndexValue(14, translation.Z)
        retMatrix.SetIndexValue(15, 1)

        GetTransformationMatrix = retMatrix

    End Function

    ''' <summary>
    ''' Draws the physical symbol. It first builds group frames: mtxBody for the swivelling body,
    ''' mtxBracketCurvePlateA/B for the body brackets, mtxConduitPort for the LED body and cones,
    ''' and mtxCMBoltA1/B1 for the ceiling mounts. For each piece it then makes a local matrix,
    ''' multiplies the group frame (and mtxBody for body-mounted pieces) onto it, builds the shape
    ''' at the origin and transforms it. Each piece rebuilds its own matrix and profile.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        Try

            ' The helper builds only the cones and bolt cylinders; shapes made with New
            ' Projection3d or New Revolution3d get their placement from Transform alone.
            Dim oSymGeomHelper As New SymbolGeometryHelper

            ' resultmatrix is rebuilt from scratch for every piece, so no transform carries from
            ' one piece to the next.
            Dim resultmatrix As New Matrix4X4
            Dim mtxBody As New Matrix4X4
            Dim mtxBracketCurvePlateA As New Matrix4X4
            Dim mtxBracketCurvePlateB As New Matrix4X4
            Dim mtxConduitPort As New Matrix4X4
            Dim mtxCMBoltA1 As New Matrix4X4
            Dim mtxCMBoltB1 As New Matrix4X4

            Dim oVector As Vector
            Dim oEulerAngles As Vector
            Dim oGeom3d As Ingr.SP3D.Common.Middle.Geometry3d
            Dim oCentLine1 As List(Of Ingr.SP3D.Common.Middle.Position)
            Dim oCentColl1 As Collection(Of Position)

            ' Body frame: lowered by half the drop (0.027305 with defaults) and turned about X by
            ' DimSwivelAngle; every body-mounted piece is multiplied by it last, so body, LED
            ' blocks, cones and body brackets swivel together.
            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(DimSwivelAngle.Value, 0, 0)
            mtxBody = GetTransformationMatrix(oVector, oEulerAngles)

            ' Body bracket A frame at x = DimCMGap/2 - DimBracketMtGap, which is 0.334645 -
            ' 0.07112 = 0.263525 with defaults, at the same height as the body frame.
            oVector = New Vector((DimCMGap.Value / 2) - DimBracketMtGap.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, 0)
            mtxBracketCurvePlateA = GetTransformationMatrix(oVector, oEulerAngles)

            ' Comparison binds tighter than And; True And 1 gives 1 and False And 1 gives 0, so
            ' this test is true exactly when DimBracketThk is positive, and zero or negative
            ' thickness skips this plate.
            If DimBracketThk.Value > 0 And 1 Then
                '**************************************************************************************************
                '   Add the Bracket Chamber.Plate.A
                '**************************************************************************************************

                oVector = New Vector((DimBracketMtGap.Value * 0.5) - DimBracketThk.Value, 0, (DimBracketMtGap.Value * 0.25))
                oEulerAngles = New Vector(0, 0, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                ' Body times group times local: every body-mounted piece uses this chaining, and a
                ' new piece needs the same order to swivel with the body.
                resultmatrix = mtxBracketCurvePlateA * resultmatrix
                resultmatrix = mtxBody * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                ' Trapezoid in the YZ plane, closed by repeating the first point: 1.6·DimBMGap1
                ' wide at z = 0, narrowing to 0.4·DimBMGap1 at 0.6 of the drop; with defaults
                ' ±0.04064 to ±0.01016 over a height of 0.032766.
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oCentColl1.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                oCentColl1.Add(New Position(0, -DimBMGap1.Value * 0.2, (DimCMHeight.Value - DimHeight.Value) * 0.6))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.2, (DimCMHeight.Value - DimHeight.Value) * 0.6))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.8, 0))

                ' Extrudes the profile along +X by the bracket thickness, so the plate's thickness
                ' runs normal to the profile plane.
                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimBracketThk.Value, True) 'Central Point 
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("BracketChamPlateA") = oGeom3d
            End If

            '**************************************************************************************************
            '   Add the Bracket.CurvePlate.A
            '**************************************************************************************************

            oVector = New Vector(DimBracketMtGap.Value * 0.25, 0, DimBracketThk.Value / 2)
            ' A quarter turn about X stands the curve plate's section up before the bracket frame
            ' places it; the translation (DimBracketMtGap/4, 0, DimBracketThk/2) is (0.01778, 0,
            ' 0.00254) with defaults.
            oEulerAngles = New Vector((System.Math.PI / 2), 0, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxBracketCurvePlateA * resultmatrix
            resultmatrix = mtxBody * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            ' Rectangle DimBracketThk wide in Y and 1.6·DimBMGap1 long in Z, centred on the
            ' origin; this is the section that gets swept.
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, -((DimBMGap1.Value * 1.6) / 2)))
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, (DimBMGap1.Value * 1.6 / 2)))
            oCentColl1.Add(New Position(0, DimBracketThk.Value / 2, (DimBMGap1.Value * 1.6) / 2))
            oCentColl1.Add(New Position(0, DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.6 / 2)))
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, -((DimBMGap1.Value * 1.6) / 2)))

            ' Sweeps the section a quarter turn about a Z-direction axis through y =
            ' DimBracketMtGap/4 - DimBracketThk/2. With defaults the axis is at 0.01524 and the
            ' section spans y = ±0.00254, so the bend runs between radius 0.0127 and 0.01778.
            oGeom3d = New Revolution3d(New LineString3d(oCentColl1), New Vector(0, 0, 1), New Position(0, (DimBracketMtGap.Value * 0.25) - DimBracketThk.Value / 2, 0), System.Math.PI / 2, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("BracketCurvePlateA") = oGeom3d

            If DimBracketThk.Value > 0 And 1 Then
                '**************************************************************************************************
                '   Add the BracketPlate.A
                '**************************************************************************************************

                oVector = New Vector(0, 0, 0)
                ' A -π/2 turn about Y lays the plate flat: it sets elements 0 to 2 to (0, 0, 1)
                ' and elements 8 to 10 to (-1, 0, 0).
                oEulerAngles = New Vector(0, -System.Math.PI / 2, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                resultmatrix = mtxBracketCurvePlateA * resultmatrix
                resultmatrix = mtxBody * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                ' Flat rectangle 1.6·DimBMGap1 by DimBracketMtGap/2, centred on the bracket frame
                ' origin; ±0.04064 by ±0.01778 with defaults.
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, (DimBracketMtGap.Value * 0.5 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, (DimBracketMtGap.Value * 0.5 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))

                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("BracketPlateA") = oGeom3d
            End If

            '**************************************************************************************************
            '   Add the Nut.A1
            '**************************************************************************************************

            oVector = New Vector(0, DimBMGap1.Value / 2, DimBracketThk.Value)
            ' Nut A1 at +DimBMGap1/2 in Y, 0.0254 with defaults, raised by one bracket thickness
            ' in Z.
            oEulerAngles = New Vector(0, -System.Math.PI / 2, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxBracketCurvePlateA * resultmatrix
            resultmatrix = mtxBody * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            ' Regular hexagon with circumradius 0.008: corners at z = ±0.008 and at y =
            ' ±sin(π/3)·0.008 ≈ ±0.006928 with z = ±0.004, the first corner repeated to close it;
            ' nut sizes are fixed and do not follow the inputs.
            oCentColl1.Add(New Position(0, 0, -0.008))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, 0, 0.008))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, 0, -0.008))

            ' Every nut is extruded a fixed 0.005 along X.
            oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), 0.005, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("NutA1") = oGeom3d

            '**************************************************************************************************
            '   Add the Nut.A2
            '**************************************************************************************************

            oVector = New Vector(0, -DimBMGap1.Value / 2, DimBracketThk.Value)
            ' Nut A2 mirrors A1 to -DimBMGap1/2; each nut block repeats the hexagon, so a size
            ' change has to be made in every copy.
            oEulerAngles = New Vector(0, -System.Math.PI / 2, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxBracketCurvePlateA * resultmatrix
            resultmatrix = mtxBody * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            oCentColl1.Add(New Position(0, 0, -0.008))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, 0, 0.008))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, 0, -0.008))

            oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), 0.005, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("NutA2") = oGeom3d

            ' Body bracket B frame: x negated plus a half turn about Z, so the side-A local code
            ' repeated below draws the mirror image at the other end.
            oVector = New Vector(-((DimCMGap.Value / 2) - DimBracketMtGap.Value), 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxBracketCurvePlateB = GetTransformationMatrix(oVector, oEulerAngles)

            If DimBracketThk.Value > 0 And 1 Then
                '**************************************************************************************************
                '   Add the Bracket Chamber.Plate.B
                '**************************************************************************************************

                oVector = New Vector((DimBracketMtGap.Value * 0.5) - DimBracketThk.Value, 0, (DimBracketMtGap.Value * 0.25))
                oEulerAngles = New Vector(0, 0, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                ' Same chaining as side A but through the B frame; an edit to a side-A piece needs
                ' the matching edit here to keep both ends symmetric.
                resultmatrix = mtxBracketCurvePlateB * resultmatrix
                resultmatrix = mtxBody * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oCentColl1.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                oCentColl1.Add(New Position(0, -DimBMGap1.Value * 0.2, (DimCMHeight.Value - DimHeight.Value) * 0.6))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.2, (DimCMHeight.Value - DimHeight.Value) * 0.6))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.8, 0))

                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimBracketThk.Value, True) 'Central Point 
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("BracketChamPlateB") = oGeom3d
            End If

            '**************************************************************************************************
            '   Add the Bracket.CurvePlate.B
            '**************************************************************************************************

            oVector = New Vector(DimBracketMtGap.Value * 0.25, 0, DimBracketThk.Value / 2)
            oEulerAngles = New Vector((System.Math.PI / 2), 0, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxBracketCurvePlateB * resultmatrix
            resultmatrix = mtxBody * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, -((DimBMGap1.Value * 1.6) / 2)))
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, (DimBMGap1.Value * 1.6 / 2)))
            oCentColl1.Add(New Position(0, DimBracketThk.Value / 2, (DimBMGap1.Value * 1.6) / 2))
            oCentColl1.Add(New Position(0, DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.6 / 2)))
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, -((DimBMGap1.Value * 1.6) / 2)))

            oGeom3d = New Revolution3d(New LineString3d(oCentColl1), New Vector(0, 0, 1), New Position(0, (DimBracketMtGap.Value * 0.25) - DimBracketThk.Value / 2, 0), System.Math.PI / 2, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("BracketCurvePlateB") = oGeom3d

            If DimBracketThk.Value > 0 And 1 Then
                '**************************************************************************************************
                '   Add the BracketPlate.B
                '**************************************************************************************************

                oVector = New Vector(0, 0, 0)
                oEulerAngles = New Vector(0, -System.Math.PI / 2, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                resultmatrix = mtxBracketCurvePlateB * resultmatrix
                resultmatrix = mtxBody * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, (DimBracketMtGap.Value * 0.5 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, (DimBracketMtGap.Value * 0.5 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))

                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("BracketPlateB") = oGeom3d
            End If

            '**************************************************************************************************
            '   Add the Nut.B1
            '**************************************************************************************************

            oVector = New Vector(0, DimBMGap1.Value / 2, DimBracketThk.Value)
            oEulerAngles = New Vector(0, -System.Math.PI / 2, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxBracketCurvePlateB * resultmatrix
            resultmatrix = mtxBody * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            oCentColl1.Add(New Position(0, 0, -0.008))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, 0, 0.008))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, 0, -0.008))

            oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), 0.005, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("NutB1") = oGeom3d

            '**************************************************************************************************
            '   Add the Nut.B2
            '**************************************************************************************************

            oVector = New Vector(0, -DimBMGap1.Value / 2, DimBracketThk.Value)
            oEulerAngles = New Vector(0, -System.Math.PI / 2, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxBracketCurvePlateB * resultmatrix
            resultmatrix = mtxBody * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            oCentColl1.Add(New Position(0, 0, -0.008))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, 0, 0.008))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, 0, -0.008))

            oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), 0.005, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("NutB2") = oGeom3d

            ' Conduit-port frame, lowered a further DimHeight - DimCPHeight; with defaults its z
            ' is -0.027305 - 0.028448 = -0.055753. It has no rotation, so only mtxBody turns the
            ' LED blocks and cones.
            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            oEulerAngles = New Vector(0, 0, 0)
            mtxConduitPort = GetTransformationMatrix(oVector, oEulerAngles)

            ' Same And 1 pattern; true when DimHeight is positive.
            If DimHeight.Value * 0.4 > 0 And 1 Then
                '**************************************************************************************************
                '   Add the LEDBody.1
                '**************************************************************************************************

                oVector = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value)
                ' A +π/2 turn about Y sets elements 8 to 10 to (1, 0, 0) and elements 0 to 2 to
                ' (0, 0, -1), carrying the profile's long Z side onto X.
                oEulerAngles = New Vector(0, System.Math.PI / 2, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                resultmatrix = mtxConduitPort * resultmatrix
                resultmatrix = mtxBody * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                ' Top block 1.6·DimBMGap1 by 1.1·DimBMGap2; ±0.04064 by ±0.2898775 with defaults.
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -((DimBMGap2.Value * 1.1) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, -((DimBMGap2.Value * 1.1) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, (DimBMGap2.Value * 1.1 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, (DimBMGap2.Value * 1.1 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -((DimBMGap2.Value * 1.1) / 2), False))

                ' Thickness 0.4·DimHeight; the local offsets of LEDBody1 (-DimCPHeight +
                ' DimHeight) and LEDBody2 (-DimCPHeight + 0.6·DimHeight) differ by exactly this
                ' amount, so changing one fraction means moving the blocks below it.
                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimHeight.Value * 0.4, True)
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("LEDBody1") = oGeom3d
            End If

            ' True when DimHeight is positive.
            If DimHeight.Value * 0.3 > 0 And 1 Then
                '**************************************************************************************************
                '   Add the LEDBody.2
                '**************************************************************************************************

                oVector = New Vector(0, 0, -DimCPHeight.Value + (DimHeight.Value * 0.6))
                oEulerAngles = New Vector(0, System.Math.PI / 2, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                resultmatrix = mtxConduitPort * resultmatrix
                resultmatrix = mtxBody * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                ' Middle block: DimWidth wide (±0.08763 with defaults) and 1.13·DimBMGap2 long,
                ' slightly longer than LEDBody1's 1.1.
                oCentColl1.Add(New Position(0, -DimWidth.Value / 2, -((DimBMGap2.Value * 1.13) / 2), False))
                oCentColl1.Add(New Position(0, DimWidth.Value / 2, -((DimBMGap2.Value * 1.13) / 2), False))
                oCentColl1.Add(New Position(0, DimWidth.Value / 2, (DimBMGap2.Value * 1.13 / 2), False))
                oCentColl1.Add(New Position(0, -DimWidth.Value / 2, (DimBMGap2.Value * 1.13 / 2), False))
                oCentColl1.Add(New Position(0, -DimWidth.Value / 2, -((DimBMGap2.Value * 1.13) / 2), False))

                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimHeight.Value * 0.3, True)
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("LEDBody2") = oGeom3d
            End If

            ' True when DimHeight is positive.
            If DimHeight.Value * 0.1 > 0 And 1 Then
                '**************************************************************************************************
                '   Add the LEDCover.1
                '**************************************************************************************************

                oVector = New Vector(0, 0, -DimCPHeight.Value + (DimHeight.Value * 0.2))
                ' Uses -π/2 about Y where the two body blocks use +π/2, reversing the extrusion;
                ' from its 0.2·DimHeight offset it reaches 0.3·DimHeight, where LEDBody2's
                ' 0.3·DimHeight extrusion from 0.6·DimHeight ends.
                oEulerAngles = New Vector(0, -System.Math.PI / 2, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                resultmatrix = mtxConduitPort * resultmatrix
                resultmatrix = mtxBody * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                ' LEDCover1 footprint DimLEDWidth by DimLEDLength; ±0.075311 by ±0.3048 with
                ' defaults.
                oCentColl1.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                oCentColl1.Add(New Position(0, DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                oCentColl1.Add(New Position(0, DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                oCentColl1.Add(New Position(0, -DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                oCentColl1.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))

                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimHeight.Value * 0.1, True)
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("LEDCover1") = oGeom3d
            End If

            '**************************************************************************************************
            '   Add the LEDCover.2
            '**************************************************************************************************

            oVector = New Vector(0, -DimHeight.Value * 0.1, -DimCPHeight.Value + (DimHeight.Value * 0.2))
            ' The -0.1·DimHeight shift in Y cancels the revolution axis offset of +0.1·DimHeight
            ' used below (a turn about Y leaves Y unchanged), centring the half-cylinder on y = 0.
            oEulerAngles = New Vector(0, System.Math.PI / 2, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxConduitPort * resultmatrix
            resultmatrix = mtxBody * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            ' Section 0.2·DimHeight wide in Y and 0.8·DimLEDLength long in Z; its edge at y =
            ' +0.1·DimHeight lies on the revolution axis.
            oCentColl1.Add(New Position(0, -((DimHeight.Value * 0.2) / 2), -((DimLEDLength.Value * 0.8) / 2)))
            oCentColl1.Add(New Position(0, -((DimHeight.Value * 0.2) / 2), (DimLEDLength.Value * 0.8 / 2)))
            oCentColl1.Add(New Position(0, DimHeight.Value * 0.2 / 2, (DimLEDLength.Value * 0.8) / 2))
            oCentColl1.Add(New Position(0, DimHeight.Value * 0.2 / 2, -(DimLEDLength.Value * 0.8 / 2)))
            oCentColl1.Add(New Position(0, -((DimHeight.Value * 0.2) / 2), -((DimLEDLength.Value * 0.8) / 2)))

            ' A half turn about that axis sweeps the section into a solid half-cylinder of radius
            ' 0.2·DimHeight; defaults give radius 0.0224536 and length 0.48768.
            oGeom3d = New Revolution3d(New LineString3d(oCentColl1), New Vector(0, 0, 1), New Position(0, DimHeight.Value * 0.1, 0), System.Math.PI, True)
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("LEDCover2") = oGeom3d

            '**************************************************************************************************
            '   Add the Conduit Ports
            '**************************************************************************************************

            oVector = New Vector(DimLength.Value / 2, 0, 0)
            ' Cone 1 frame at +DimLength/2 inside the conduit-port frame, turned a half turn about
            ' Z relative to cone 2 so the two mirror each other.
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxConduitPort * resultmatrix
            resultmatrix = mtxBody * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())

            ' Cone size arguments 0.25·DimBMGap1 and 0.3·DimBMGap1 (0.0127 and 0.01524 with
            ' defaults); the length (DimLength - 1.1·DimBMGap2)/2 equals DimLength/2 minus
            ' LEDBody1's half length: 0.329438 - 0.2898775 = 0.0395605.
            oGeom3d = oSymGeomHelper.CreateEccentricCone(OccurrenceConnection, DimBMGap1.Value * 0.5 / 2, DimBMGap1.Value * 0.6 / 2, (DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0)
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("Port1") = oGeom3d

            '**************************************************************************************************
            '   Add the Conduit Ports
            '**************************************************************************************************

            oVector = New Vector(-DimLength.Value / 2, 0, 0)
            ' Cone 2 frame at -DimLength/2 with no rotation; it uses the same cone arguments as
            ' cone 1.
            oEulerAngles = New Vector(0, 0, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxConduitPort * resultmatrix
            resultmatrix = mtxBody * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())

            oGeom3d = oSymGeomHelper.CreateEccentricCone(OccurrenceConnection, DimBMGap1.Value * 0.5 / 2, DimBMGap1.Value * 0.6 / 2, (DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0)
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("Port2") = oGeom3d


            ' Ceiling-mount frame A at +DimCMGap/2 (0.334645 with defaults). Pieces in this frame
            ' are not multiplied by mtxBody, so they stay put when DimSwivelAngle changes.
            oVector = New Vector(DimCMGap.Value / 2, 0, 0)
            oEulerAngles = New Vector(0, 0, 0)
            mtxCMBoltA1 = GetTransformationMatrix(oVector, oEulerAngles)

            '**************************************************************************************************
            '   Add the CM Bolt.A1
            '**************************************************************************************************

            oVector = New Vector(-(DimBracketMtGap.Value * 0.5) + DimBracketThk.Value + 0.005, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            ' Bolt at x = -DimBracketMtGap/2 + DimBracketThk + 0.005, which is -0.02548 with
            ' defaults (0.309165 overall), at drop/2 below the frame; the extra 0.005 equals the
            ' nut extrusion depth, so the bolt starts where CM nut A1's extrusion ends.
            oEulerAngles = New Vector(0, 0, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxCMBoltA1 * resultmatrix
            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            ' Cylinder with fixed arguments 0.004 and 0.005, not scaled by any input.
            oGeom3d = oSymGeomHelper.CreateCylinder(OccurrenceConnection, 0.004, 0.005)
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("CMBoltA1") = oGeom3d

            ' True when DimBracketThk is positive.
            If DimBracketThk.Value > 0 And 1 Then
                '**************************************************************************************************
                '   Add the CM Chamber.Plate.A
                '**************************************************************************************************

                oVector = New Vector(-(DimBracketMtGap.Value / 2), 0, -((DimBracketMtGap.Value * 0.25)))
                ' A half turn about X sets element 10 to -1, so the trapezoid's narrow end points
                ' toward -Z; it is placed at x = -DimBracketMtGap/2 and z = -DimBracketMtGap/4 in
                ' the ceiling-mount frame.
                oEulerAngles = New Vector((System.Math.PI), 0, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                resultmatrix = mtxCMBoltA1 * resultmatrix
                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())

                oCentColl1 = New Collection(Of Position)

                ' Narrower than the body-side trapezoid: 1.2·DimBMGap1 at the base and
                ' 0.6·DimBMGap1 at 0.65 of the drop; ±0.03048 to ±0.01524 over a height of
                ' 0.0354965 with defaults.
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.6, 0))
                oCentColl1.Add(New Position(0, -DimBMGap1.Value * 0.6, 0))
                oCentColl1.Add(New Position(0, -DimBMGap1.Value * 0.3, (DimCMHeight.Value - DimHeight.Value) * 0.65))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.3, (DimCMHeight.Value - DimHeight.Value) * 0.65))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.6, 0))

                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimBracketThk.Value, True) 'Central Point 
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("CMChamPlateA") = oGeom3d
            End If


            '**************************************************************************************************
            '   Add the CM CurvePlate.A
            '**************************************************************************************************

            oVector = New Vector(-(DimBracketMtGap.Value * 0.25), 0, -(DimBracketThk.Value / 2))
            ' Angles (π/2, -π, 0) add a half turn about Y to the body-side curve plate's quarter
            ' turn about X, and the translation negates both of that plate's x and z offsets.
            oEulerAngles = New Vector((System.Math.PI / 2), -System.Math.PI, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxCMBoltA1 * resultmatrix
            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())

            oCentColl1 = New Collection(Of Position)

            ' Same swept rectangle as the body curve plates but 1.2·DimBMGap1 long instead of 1.6;
            ' the sweep below uses the same axis and quarter turn.
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, -((DimBMGap1.Value * 1.2) / 2)))
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, (DimBMGap1.Value * 1.2 / 2)))
            oCentColl1.Add(New Position(0, DimBracketThk.Value / 2, (DimBMGap1.Value * 1.2) / 2))
            oCentColl1.Add(New Position(0, DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.2 / 2)))
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, -((DimBMGap1.Value * 1.2) / 2)))

            oGeom3d = New Revolution3d(New LineString3d(oCentColl1), New Vector(0, 0, 1), New Position(0, (DimBracketMtGap.Value * 0.25) - DimBracketThk.Value / 2, 0), System.Math.PI / 2, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("CMCurvePlateA") = oGeom3d

            '**************************
            '*  Add the Nut CM.A1
            '**************************

            oVector = New Vector(-(DimBracketMtGap.Value * 0.5) + DimBracketThk.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, 0)
            ' CM nut A1 at x = -DimBracketMtGap/2 + DimBracketThk, -0.03048 with defaults, with no
            ' rotation, so its hexagon extrudes along +X.
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxCMBoltA1 * resultmatrix
            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())

            oCentColl1 = New Collection(Of Position)

            oCentColl1.Add(New Position(0, 0, -0.008))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, 0, 0.008))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, 0, -0.008))

            oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), 0.005, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("CMNutA1") = oGeom3d

            '**************************
            '*  Add the Nut CM.A2
            '**************************

            oVector = New Vector(-(DimBracketMtGap.Value * 0.5) - DimBracketThk.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            ' CM nut A2 sits 2·DimBracketThk further out at -DimBracketMtGap/2 - DimBracketThk;
            ' the half turn about Y sets element 0 to -1, reversing its extrusion relative to CM
            ' nut A1.
            oEulerAngles = New Vector(0, System.Math.PI, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxCMBoltA1 * resultmatrix
            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())

            oCentColl1 = New Collection(Of Position)

            oCentColl1.Add(New Position(0, 0, -0.008))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, 0, 0.008))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, 0, -0.008))

            oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), 0.005, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("CMNutA2") = oGeom3d

            ' True when DimBracketThk is positive.
            If DimBracketThk.Value > 0 And 1 Then
                '**************************************************************************************************
                '   Add the CM Plate.A
                '**************************************************************************************************

                oVector = New Vector(0, 0, 0)
                ' Turns +π/2 about Y where the body bracket plates use -π/2, reversing the
                ' extrusion direction.
                oEulerAngles = New Vector(0, System.Math.PI / 2, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                resultmatrix = mtxCMBoltA1 * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                ' Rectangle 1.2·DimBMGap1 by DimBracketMtGap/2, centred on the ceiling-mount frame
                ' origin.
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.2) / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.2 / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.2 / 2, (DimBracketMtGap.Value * 0.5 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.2) / 2, (DimBracketMtGap.Value * 0.5 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.2) / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))

                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("CMPlateA") = oGeom3d
            End If

            oVector = New Vector(-DimCMGap.Value / 2, 0, 0)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            ' Ceiling-mount frame B at -DimCMGap/2 with a half turn about Z, so the side-A local
            ' definitions repeated below draw the mirrored mount; like frame A it is not combined
            ' with mtxBody.
            mtxCMBoltB1 = GetTransformationMatrix(oVector, oEulerAngles)

            '**************************************************************************************************
            '   Add the CM Bolt.B1
            '**************************************************************************************************

            oVector = New Vector(-(DimBracketMtGap.Value * 0.5) + DimBracketThk.Value + 0.005, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            ' Side-B pieces repeat the side-A local matrices and profiles exactly; keep both
            ' blocks in step when editing.
            resultmatrix = mtxCMBoltB1 * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oGeom3d = oSymGeomHelper.CreateCylinder(OccurrenceConnection, 0.004, 0.005)
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("CMBoltB1") = oGeom3d

            If DimBracketThk.Value > 0 And 1 Then
                '**************************************************************************************************
                '   Add the CM Chamber.Plate.B
                '**************************************************************************************************

                oVector = New Vector(-(DimBracketMtGap.Value / 2), 0, -((DimBracketMtGap.Value * 0.25)))
                oEulerAngles = New Vector((System.Math.PI), 0, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                resultmatrix = mtxCMBoltB1 * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.6, 0))
                oCentColl1.Add(New Position(0, -DimBMGap1.Value * 0.6, 0))
                oCentColl1.Add(New Position(0, -DimBMGap1.Value * 0.3, (DimCMHeight.Value - DimHeight.Value) * 0.65))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.3, (DimCMHeight.Value - DimHeight.Value) * 0.65))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 0.6, 0))

                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimBracketThk.Value, True) 'Central Point 
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("CMChamPlateB") = oGeom3d
            End If

            '**************************************************************************************************
            '   Add the CM CurvePlate.B
            '**************************************************************************************************

            oVector = New Vector(-(DimBracketMtGap.Value * 0.25), 0, -(DimBracketThk.Value / 2))
            oEulerAngles = New Vector((System.Math.PI / 2), -System.Math.PI, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxCMBoltB1 * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, -((DimBMGap1.Value * 1.2) / 2)))
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, (DimBMGap1.Value * 1.2 / 2)))
            oCentColl1.Add(New Position(0, DimBracketThk.Value / 2, (DimBMGap1.Value * 1.2) / 2))
            oCentColl1.Add(New Position(0, DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.2 / 2)))
            oCentColl1.Add(New Position(0, -(DimBracketThk.Value / 2) * 1, -((DimBMGap1.Value * 1.2) / 2)))

            oGeom3d = New Revolution3d(New LineString3d(oCentColl1), New Vector(0, 0, 1), New Position(0, (DimBracketMtGap.Value * 0.25) - DimBracketThk.Value / 2, 0), System.Math.PI / 2, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("CMCurvePlateB") = oGeom3d

            '**************************
            '*  Add the Nut CM.B1
            '**************************

            oVector = New Vector(-(DimBracketMtGap.Value * 0.5) + DimBracketThk.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxCMBoltB1 * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            oCentColl1.Add(New Position(0, 0, -0.008))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, 0, 0.008))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, 0, -0.008))

            oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), 0.005, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("CMNutB1") = oGeom3d

            '**************************
            '*  Add the Nut CM.B2
            '**************************

            oVector = New Vector(-(DimBracketMtGap.Value * 0.5) - DimBracketThk.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, System.Math.PI, 0)
            resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

            resultmatrix = mtxCMBoltB1 * resultmatrix

            oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
            oCentColl1 = New Collection(Of Position)

            oCentColl1.Add(New Position(0, 0, -0.008))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, -Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, 0, 0.008))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, 0.004))
            oCentColl1.Add(New Position(0, Math.Sin(System.Math.PI / 3) * 0.008, -0.004))
            oCentColl1.Add(New Position(0, 0, -0.008))

            oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), 0.005, True) 'Central Point 
            oGeom3d.Transform(resultmatrix)

            SimplePhysical.Outputs("CMNutB2") = oGeom3d

            If DimBracketThk.Value > 0 And 1 Then
                '**************************************************************************************************
                '   Add the CM Plate.B
                '**************************************************************************************************

                oVector = New Vector(0, 0, 0)
                oEulerAngles = New Vector(0, System.Math.PI / 2, 0)
                resultmatrix = GetTransformationMatrix(oVector, oEulerAngles)

                resultmatrix = mtxCMBoltB1 * resultmatrix

                oSymGeomHelper.SetActiveMatrix(New Matrix4X4())
                oCentColl1 = New Collection(Of Position)

                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.2) / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.2 / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))
                oCentColl1.Add(New Position(0, DimBMGap1.Value * 1.2 / 2, (DimBracketMtGap.Value * 0.5 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.2) / 2, (DimBracketMtGap.Value * 0.5 / 2), False))
                oCentColl1.Add(New Position(0, -(DimBMGap1.Value * 1.2) / 2, -((DimBracketMtGap.Value * 0.5) / 2), False))

                oGeom3d = New Projection3d(New LineString3d(oCentColl1), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeom3d.Transform(resultmatrix)

                SimplePhysical.Outputs("CMPlateB") = oGeom3d
            End If

            '**************************************************************************************************
            '   Add the variables
            '**************************************************************************************************

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(DimSwivelAngle.Value, 0, 0)
            mtxBody = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector((DimCMGap.Value / 2) - DimBracketMtGap.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, 0)
            mtxBracketCurvePlateA = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-((DimCMGap.Value / 2) - DimBracketMtGap.Value), 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxBracketCurvePlateB = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            oEulerAngles = New Vector(0, 0, 0)
            mtxConduitPort = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(DimCMGap.Value / 2, 0, 0)
            oEulerAngles = New Vector(0, 0, 0)
            mtxCMBoltA1 = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-(DimCMGap.Value / 2), 0, 0)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxCMBoltB1 = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(DimSwivelAngle.Value, 0, 0)
            mtxBody = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector((DimCMGap.Value / 2) - DimBracketMtGap.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, 0)
            mtxBracketCurvePlateA = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-((DimCMGap.Value / 2) - DimBracketMtGap.Value), 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxBracketCurvePlateB = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            oEulerAngles = New Vector(0, 0, 0)
            mtxConduitPort = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(DimCMGap.Value / 2, 0, 0)
            oEulerAngles = New Vector(0, 0, 0)
            mtxCMBoltA1 = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-(DimCMGap.Value / 2), 0, 0)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxCMBoltB1 = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(DimSwivelAngle.Value, 0, 0)
            mtxBody = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector((DimCMGap.Value / 2) - DimBracketMtGap.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, 0)
            mtxBracketCurvePlateA = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-((DimCMGap.Value / 2) - DimBracketMtGap.Value), 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxBracketCurvePlateB = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            oEulerAngles = New Vector(0, 0, 0)
            mtxConduitPort = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(DimCMGap.Value / 2, 0, 0)
            oEulerAngles = New Vector(0, 0, 0)
            mtxCMBoltA1 = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-(DimCMGap.Value / 2), 0, 0)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxCMBoltB1 = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(DimSwivelAngle.Value, 0, 0)
            mtxBody = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector((DimCMGap.Value / 2) - DimBracketMtGap.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, 0)
            mtxBracketCurvePlateA = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-((DimCMGap.Value / 2) - DimBracketMtGap.Value), 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxBracketCurvePlateB = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            oEulerAngles = New Vector(0, 0, 0)
            mtxConduitPort = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(DimCMGap.Value / 2, 0, 0)
            oEulerAngles = New Vector(0, 0, 0)
            mtxCMBoltA1 = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-(DimCMGap.Value / 2), 0, 0)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxCMBoltB1 = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(DimSwivelAngle.Value, 0, 0)
            mtxBody = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector((DimCMGap.Value / 2) - DimBracketMtGap.Value, 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, 0)
            mtxBracketCurvePlateA = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-((DimCMGap.Value / 2) - DimBracketMtGap.Value), 0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxBracketCurvePlateB = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(0, 0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            oEulerAngles = New Vector(0, 0, 0)
            mtxConduitPort = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(DimCMGap.Value / 2, 0, 0)
            oEulerAngles = New Vector(0, 0, 0)
            mtxCMBoltA1 = GetTransformationMatrix(oVector, oEulerAngles)

            oVector = New Vector(-(DimCMGap.Value / 2), 0, 0)
            oEulerAngles = New Vector(0, 0, System.Math.PI)
            mtxCMBoltB1 = GetTransformationMatrix(oVector, oEulerAngles)

        Catch Exp As Exception
            ' A bare Throw rethrows the caught exception with its stack trace intact.
            Throw
        End Try


    End Sub

#End Region

#Region "Equipment"

    ''' <summary>
    ''' Runs the output life cycle for the datum point and three cable ports, then calls
    ''' EvaluateWeightCG. Each output follows one rule. It is skipped if the user deleted it; it is
    ''' created if it has no object yet; otherwise it is recomputed unless
    ''' IsBehaviorControlledByUser reports user control. Finally it may be deleted independently
    ''' only when that check is true.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must come first: the create and evaluate methods below read _equipment for the part
            ' number and the placement matrix.
            _equipment = Occurrence

#Region "Outputs"

            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    ' Creation also evaluates the position, so a new output needs no second call.
                    DatumPoint1.Output = Me.CreateDatumPoint1
                Else
                    If Not Me.IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        Me.EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' Evaluated after a possible creation, so it reflects the object now held in
                ' Output.
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = Me.CreateCablePort1
                Else
                    If Not Me.IsBehaviorControlledByUser(CablePort1.Output) Then
                        Me.EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = Me.CreateCablePort2
                Else
                    If Not Me.IsBehaviorControlledByUser(CablePort2.Output) Then
                        Me.EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                CablePort2.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Port 3 follows the same pattern; its placement differs only inside
            ' EvaluateCablePort3.
            If Not CablePort3.HasBeenDeletedByUser Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = Me.CreateCablePort3
                Else
                    If Not Me.IsBehaviorControlledByUser(CablePort3.Output) Then
                        Me.EvaluateCablePort3(CablePort3.Output)
                    End If
                End If
                CablePort3.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort3.Output)
            End If

#End Region

            ' Called with the occurrence; the implementation in this class has an empty body.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub


#End Region

#Region "Port CM.A"
    ' Port Calculations
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        ' The second constructor argument is the port index, 1 here and 2 and 3 in the sibling
        ' methods; the port is owned by _equipment and takes its part number.
        Dim cablePort As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
        ' The return value is set before evaluation; the caller receives the same object that
        ' EvaluateCablePort1 positions.
        CreateCablePort1 = cablePort
        ' Evaluate the position and orientation
        EvaluateCablePort1(cablePort)
    End Function

    ''' <summary>
    ''' Places port 1 in model coordinates. The local offset becomes a matrix, the equipment's
    ''' matrix is multiplied onto it, and the result's origin and X axis become the port location
    ''' and normal. It runs on creation and on each later evaluation not under user control, so it
    ''' derives everything from the current inputs.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)

        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort
        ' Implicit narrowing from BusinessObject; an argument that is not a CablePort raises an
        ' invalid-cast exception here.
        cablePort = businessObject

        ' Set the PortPlacementType to Cable.Rectangular
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.Cable_Rectangular
        ' Determine the orientation Matrix
        Dim oVector As Vector
        Dim oEulerAngles As Vector
        Dim oMatrix As Matrix4X4

        ' Offset r = (DimHeight - DimCPHeight) + drop/2 is turned about X by DimSwivelAngle (y =
        ' r·sin, z = -r·cos) and then lowered by drop/2, matching the conduit-port frame under the
        ' body swivel. With defaults and zero swivel, r = 0.028448 + 0.027305 = 0.055753, giving
        ' (0.329438, 0, -0.083058).
        oVector = New Vector(DimLength.Value / 2, Math.Sin(DimSwivelAngle.Value) * ((DimHeight.Value - DimCPHeight.Value) + ((DimCMHeight.Value - DimHeight.Value) / 2)), -(DimCMHeight.Value - DimHeight.Value) / 2 - System.Math.Cos(DimSwivelAngle.Value) * ((DimHeight.Value - DimCPHeight.Value) + ((DimCMHeight.Value - DimHeight.Value) / 2)))
        oEulerAngles = New Vector(0, 0, 0)
        ' Multiplying by _equipment.Matrix turns the symbol-local placement into model
        ' coordinates; the angles are zero, so the normal follows the equipment's own X axis.
        oMatrix = _equipment.Matrix * CType(GetTransformationMatrix(oVector, oEulerAngles), Matrix4X4)

        ' Identify the cable end face center position and the Cable port direction 
        cablePort.Location = oMatrix.Origin
        cablePort.NormalVector = oMatrix.XAxis

    End Sub
#End Region

#Region "Port CM.B"

    ' Port Calculations
    Private Function CreateCablePort2() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim cablePort As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
        CreateCablePort2 = cablePort
        ' Evaluate the position and orientation
        EvaluateCablePort2(cablePort)
    End Function

    ''' <summary>
    ''' Same as EvaluateCablePort1 but at -DimLength/2 and with a half turn about Z.
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)

        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort
        cablePort = businessObject

        ' Set the PortPlacementType to Cable.Rectangular
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.Cable_Rectangular
        ' Determine the orientation Matrix
        Dim oVector As Vector
        Dim oEulerAngles As Vector
        Dim oMatrix As Matrix4X4

        oVector = New Vector(-DimLength.Value / 2, Math.Sin(DimSwivelAngle.Value) * ((DimHeight.Value - DimCPHeight.Value) + ((DimCMHeight.Value - DimHeight.Value) / 2)), -(DimCMHeight.Value - DimHeight.Value) / 2 - System.Math.Cos(DimSwivelAngle.Value) * ((DimHeight.Value - DimCPHeight.Value) + ((DimCMHeight.Value - DimHeight.Value) / 2)))
        ' The half turn about Z sets elements 0 to 2 to (-1, 0, 0), so the XAxis used as the
        ' normal points along -X, opposite to port 1.
        oEulerAngles = New Vector(0, 0, System.Math.PI)
        oMatrix = _equipment.Matrix * CType(GetTransformationMatrix(oVector, oEulerAngles), Matrix4X4)

        ' Identify the cable end face center position and the Cable port direction 
        cablePort.Location = oMatrix.Origin
        cablePort.NormalVector = oMatrix.XAxis

    End Sub

#End Region

#Region "Port DS"

    ' Port Calculations
    Private Function CreateCablePort3() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim cablePort As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort3.Output
        CreateCablePort3 = cablePort
        ' Evaluate the position and orientation
        EvaluateCablePort3(cablePort)
    End Function

    ''' <summary>
    ''' Places port 3 below the body centre on the swivel arc and tilts its direction with the
    ''' swivel.
    ''' </summary>
    Private Sub EvaluateCablePort3(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)

        Dim cablePort As Ingr.SP3D.Equipment.Middle.CablePort
        cablePort = businessObject

        ' Set the PortPlacementType to Cable.Rectangular
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.Cable_Rectangular
        ' Determine the orientation Matrix
        Dim oVector As Vector
        Dim oEulerAngles As Vector
        Dim oMatrix As Matrix4X4

        ' Same turn about X as ports 1 and 2 but with radius drop/2 only. With zero swivel the
        ' location is (0, 0, -drop), -0.05461 with defaults, which is where LEDBody1's offset
        ' lands: -0.027305 - 0.055753 + 0.028448.
        oVector = New Vector(0, Math.Sin(DimSwivelAngle.Value) * ((DimCMHeight.Value - DimHeight.Value) / 2), -(DimCMHeight.Value - DimHeight.Value) / 2 - System.Math.Cos(DimSwivelAngle.Value) * ((DimCMHeight.Value - DimHeight.Value) / 2))
        ' With zero swivel, angles (0, -π/2, π/2) give x = 0.5, y = -0.5, z = 0.5 and w = 0.5,
        ' putting (0, 0, 1) in elements 0 to 2, so the normal points along +Z; DimSwivelAngle
        ' enters the Y angle, so the normal tilts as the body swivels.
        oEulerAngles = New Vector(0, (-System.Math.PI / 2) - DimSwivelAngle.Value, System.Math.PI / 2)
        oMatrix = _equipment.Matrix * CType(GetTransformationMatrix(oVector, oEulerAngles), Matrix4X4)

        ' Identify the cable end face center position and the Cable port direction 
        cablePort.Location = oMatrix.Origin
        cablePort.NormalVector = oMatrix.XAxis

    End Sub

#End Region

#Region "Datum Point"

    ''' <summary>
    ''' Creates the datum shape in the reference-geometry aspect at the origin, facing +X, then
    ''' positions it through EvaluateDatumPoint1 so creation and refresh share one placement.
    ''' </summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim point As New Position(0, 0, 0)
        Dim datumPoint As Ingr.SP3D.Equipment.Middle.GenericShape
        datumPoint = Me.CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.PositiveX, point, False)

        CreateDatumPoint1 = datumPoint
        EvaluateDatumPoint1(datumPoint)
    End Function


    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim datumPoint As Ingr.SP3D.Equipment.Middle.GenericShape
        datumPoint = businessObject
        Dim point As New Position(0, 0, 0)
        ' Pins the datum point to the parent's origin on each evaluation not under user control;
        ' no input moves it.
        Me.SetChildPositonRelativeToParent(datumPoint, point)
    End Sub

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Returns System.Math.Atan of d, an angle in radians between -π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return System.Math.Atan(d)
    End Function
#End Region

#Region "Weight and CG Methods"


    ''' <summary>
    ''' Interface member of ICustomWeightCG; its body is empty, so this class sets no weight or
    ''' centre-of-gravity values.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

#Region "Piping Port"

    ''' <summary>
    ''' Data holder filled from a PipePortDef. Each field copies the like-named property, except
    ''' FlangeProjection and SeatingDepth, which depend on TerminationClass, and NPD, which is split
    ''' into a size and its units.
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
            ' FlangeProjection and SeatingDepth copy the definition's offset and depth only when
            ' TerminationClass is 5 and are zero for any other class, while
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth keep the raw values
            ' in both cases.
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
            ' NPD is kept as two fields: the numeric Size here and the Units value on the next
            ' line.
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
