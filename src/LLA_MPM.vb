' Defines a parametric equipment symbol whose physical shape is built from rectangular profiles
' swept along X, cylinders and two trapezoid solids. Every size is a ratio or difference of ten
' length inputs, and the assembly outputs are a datum shape and two cable ports. ConstructOutputs
' first clamps the bracket spacing input into its allowed range. It then builds each solid in a
' local frame and places it by composing offset matrices from GetTransformationMatrix with a
' shared vertical shift, plus a left or right placement for the two mirrored bracket sets.
' EvaluateAssembly stores the equipment occurrence in _equipment before any port is created or
' moved, because the port methods read its part number and matrix. Ports and the datum follow one
' rule: skip when deleted, create when missing, otherwise recompute unless the user has taken
' control.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle


''' <summary>
''' Solids go to the Physical aspect and vary in number, because all but the two trapezoids are
''' built only when a size expression is positive. The datum shape and the two cable ports go to the
''' three AssemblyOutput fields. Each Input field is read through its Value property, and one of
''' them, DimMLLA_MP_B, is also written back during ConstructOutputs.
''' </summary>
<SymbolVersion("1.0.0.0"), VariableOutputs(), CacheOption(CType(4, CacheOptionType))> _
Public Class LLA_MPM
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG


#Region "Variables"

    'Declare all variables here so dims can be in the
    'custom assembly property editor.
    Private _equipment As Equipment

#End Region

#Region "Inputs"

    'NOTE: ALL INPUTS ARE EVALUATED AFTER ALL CLASSES
    '      AND THE SHARED CLASS INIT METHOD

    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Lengths are in metres, since the range message converts them with ConvertMToInch. A is the
    ''' overall length along X: the cable ports sit at plus and minus A/2 (±0.359791 at the
    ''' default), and the body, terminal and LED lengths are all derived from it.
    ''' </summary>
    <InputDouble(2, "DimMLLA_A", "Length", 0.719582)> Public DimMLLA_A As InputDouble
    ''' <summary>
    ''' Almost every vertical size is a fixed fraction of H. Three recurring groups simplify as
    ''' follows: H - H/1.5 is H/3 (0.02286), H - H/1.8 - (H - H/1.5) is H/9 (0.00762), and H/1.8 +
    ''' H/9 is 2H/3 (0.04572) at the default 0.06858.
    ''' </summary>
    <InputDouble(3, "DimMLLA_H", "Height", 0.06858)> Public DimMLLA_H As InputDouble
    ''' <summary>
    ''' Spacing of the two mirrored bracket sets. ConstructOutputs clamps it into [DimGapMin,
    ''' DimGapMax] and writes the clamped value back before trans4 and trans5 use it. With t =
    ''' H*1.05/4, the bracket centres land at X = ±(B/2 - t), ±0.134398 at defaults.
    ''' </summary>
    <InputDouble(4, "DimMLLA_MP_B", "B", 0.3048)> Public DimMLLA_MP_B As InputDouble
    ''' <summary>
    ''' The difference d = MP_H2 - MP_H (0.004572 at defaults) is the plate thickness used by every
    ''' bracket part. When d is not positive, the small bolt shanks Bolt2, Bolt3, Bolt5 and Bolt6
    ''' are skipped, and the MagnaPro3-type parts keep only their t - d length check.
    ''' </summary>
    <InputDouble(5, "DimMLLA_MP_H", "H", 0.108712)> Public DimMLLA_MP_H As InputDouble
    ''' <summary>
    ''' Besides fixing the plate thickness, MP_H2 sets trans1, the vertical shift H - MP_H2 applied
    ''' to every solid (-0.044704 at defaults). That shift brings the top of the wide bracket plate,
    ''' at local Z = -H + MP_H2, exactly to Z = 0.
    ''' </summary>
    <InputDouble(6, "DimMLLA_MP_H2", "MLLA MagnaPro Height2", 0.113284)> Public DimMLLA_MP_H2 As InputDouble
    ''' <summary>
    ''' Width of the wide bracket plate across Y. A twelfth of it (0.027263 at the default) is the
    ''' width of the narrow outer strips beside the plate.
    ''' </summary>
    <InputDouble(7, "DimMLLA_MP_W", "MLLA MagnaPro Width", 0.327152)> Public DimMLLA_MP_W As InputDouble
    ''' <summary>
    ''' Spacing between the inner strips and the top width given to the trapezoid. MP_W2/1.16 sets
    ''' the width of the lower plate (0.208017 at the default), and MP_W2/1.5 is the trapezoid's
    ''' second width.
    ''' </summary>
    <InputDouble(8, "DimMLLA_MP_W2", "MLLA MagnaPro Width2", 0.2413)> Public DimMLLA_MP_W2 As InputDouble
    ''' <summary>
    ''' Width of the main body across Y. The housing and LED use W/1.2, the upper strip W/1.75, and
    ''' the flat mount plate W/1.6 (0.098743 at the default).
    ''' </summary>
    <InputDouble(9, "DimMLLA_W", "Width", 0.157988)> Public DimMLLA_W As InputDouble
    ''' <summary>
    ''' Bounds used only by the range check on DimMLLA_MP_B. The defaults are 12 and 22 inches
    ''' (0.3048 and 0.5588 m), and the default B equals the minimum.
    ''' </summary>
    <InputDouble(10, "DimGapMin", "Mount Minimum Gap", 0.3048)> Public DimGapMin As InputDouble
    <InputDouble(11, "DimGapMax", "Mount Maximum Gap", 0.5588)> Public DimGapMax As InputDouble

#End Region

#Region "Outputs"

    ''' <summary>
    ''' Holds the datum shape made by CreateDatumPoint1 on the first evaluation. CablePort1 and
    ''' CablePort2 below hold the ports made by their Create methods.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), _
       CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1"), _
           CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2"), _
           CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
    Public CablePort2 As AssemblyOutput

#End Region

#Region "Representations"

    ''' <summary>
    ''' Every solid from ConstructOutputs is stored in this aspect's Outputs under its own string
    ''' key, at most 38 keys in all. MagnaPro9 and MagnaPro18 are unconditional; each other key
    ''' appears only when its guard expression is positive.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))> Public SimplePhysical As AspectDefinition

#End Region

#Region "Construct Symbol Helper"

    '----------------------------------------------------------------------
    'Build a transformation matrix from a translation and Euler angles
    '----------------------------------------------------------------------
    Private Function GetTransformationMatrix(ByVal translation As Vector,
                                         ByVal eulerAngles As Vector)

        ' Half-angle sines and cosines feed the standard Z-Y-X Euler-to-quaternion formulas: yaw
        ' about Z, then pitch about Y, then roll about X. Every caller passes angles that are 0,
        ' pi/2 or pi.
        Dim sy As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cy As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sz As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cz As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sx As Double = Math.Sin(eulerAngles.X / 2)
        Dim cx As Double = Math.Cos(eulerAngles.X / 2)
        Dim cyCz As Double = cy * cz
        Dim sySz As Double = sy * sz
        ' x, y and z form the quaternion's vector part and q0 its scalar part. For all-zero angles
        ' they are 0, 0, 0 and 1, so the rotation block becomes identity and the result is a pure
        ' translation.
        Dim x As Double = sx * cyCz - cx * sySz
        Dim y As Double = cx * sy * cz + sx * cy * sz
        Dim z As Double = cx * cy * sz - sx * sy * cz
        Dim q0 As Double = cx * cyCz + sx * sySz
        Dim rotatedMatrix As New Matrix4X4()

        ' The rotation block comes from the unit quaternion. Worked: angles (0, 0, pi/2) give z =
        ' q0 = 0.7071, making entries 0 and 5 zero, entry 1 one and entry 4 minus one, a quarter
        ' turn about Z. Angles (0, pi, 0) give y = 1 and q0 = 0, so entries 0 and 10 become -1, a
        ' half turn about Y that reverses X and Z. Angles (0, 0, pi) reverse X and Y.
        rotatedMatrix.SetIndexValue(0, (q0 * q0 + x * x - y * y - z * z))
        rotatedMatrix.SetIndexValue(1, (2 * x * y + 2 * q0 * z))
        rotatedMatrix.SetIndexValue(2, (2 * x * z - 2 * q0 * y))
        ' Entries 3, 7 and 11 are zero and entry 15 is one, while entries 12 to 14 carry the
        ' translation. The result is therefore a rigid move with no scale, ready to be chained
        ' with * in ConstructOutputs.
        rotatedMatrix.SetIndexValue(3, 0.0)
        rotatedMatrix.SetIndexValue(4, (2 * x * y - 2 * q0 * z))
        rotatedMatrix.SetIndexValue(5, (q0 * q0 - x * x + y * y - z * z))
        rotatedMatrix.SetIndexValue(6, (2 * y * z + 2 * q0 * x))
        rotatedMatrix.SetIndexValue(7, 0.0)
        rotatedMatrix.SetIndexValue(8, (2 * x * z + 2 * q0 * y))
        rotatedMatrix.SetIndexValue(9, (2 * y * z - 2 * q0 * x))
        rotatedMatrix.SetIndexValue(10, (q0 * q0 - x * x - y * y + z * z))
        rotatedMatrix.SetIndexValue(11, 0.0)
        rotatedMatrix.SetIndexValue(12, translation.X)
        rotatedMatrix.SetIndexValue(13, translation.Y)
        rotatedMatrix.SetIndexValue(14, translation.Z)
        rotatedMatrix.SetIndexValue(15, 1.0)

        Return rotatedMatrix
    End Function
#End Region

#Region "Construct Outputs"

    ''' <summary>
    ''' Every solid follows the same steps: build a profile or primitive in a local frame, take an
    ''' offset matrix trans2 from GetTransformationMatrix, and transform it. The transform is trans1
    ''' * trans2 for the body parts and trans1 * (trans4 * trans2) or trans1 * (trans5 * trans2) for
    ''' the bracket parts, so trans2 acts first and the vertical shift last.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' The handler at the end rethrows whatever is raised. A failure while building one solid
        ' therefore stops all solids after it from being built in this call.
        Try
            ' One helper instance creates every cylinder and trapezoid. Each block hands it a
            ' freshly constructed active matrix, and the solid's placement comes from the explicit
            ' Transform call that follows.
            Dim oSGHelper As New SymbolGeometryHelper
            Dim trans1 As New Matrix4X4
            Dim trans2 As New Matrix4X4
            Dim trans4 As New Matrix4X4
            Dim trans5 As New Matrix4X4
            Dim offset As Vector
            Dim eulerAngles As Vector
            Dim positionColl As Collection(Of Position)
            Dim bodyLineString1 As LineString3d
            Dim body As Geometry3d
            Dim port As ControlPoint
            Dim portOccurrence As BusinessObject
            Dim cs1 As List(Of Position)
            Dim cs2 As Collection(Of Position)


            '--------------------------------------------
            'Create Physical Aspect Outputs
            '--------------------------------------------

            offset = New Vector(0, 0, DimMLLA_H.Value - DimMLLA_MP_H2.Value)
            eulerAngles = New Vector(0, 0, 0)
            ' trans1 is a pure shift of H - MP_H2 along Z and is the outermost factor for every
            ' solid. It does not depend on B, so computing it before the range check has no effect
            ' on the result.
            trans1 = GetTransformationMatrix(offset, eulerAngles)

            ' The message is built from the unclamped B and both bounds converted to inches. It
            ' therefore reports the value that was entered, not the value it is clamped to.
            Dim installationAreaMessage As String = "The value for dimension B (" & Common.ConvertMToInch(DimMLLA_MP_B.Value) & " inch) is invalid as per standard. B value should be between " & Common.ConvertMToInch(DimGapMin.Value) & " inch and " & Common.ConvertMToInch(DimGapMax.Value) & " inch."
            ' An out-of-range B is reported and clamped to the nearer bound, and the clamped value
            ' is written back into the input so trans4 and trans5 use it. Example: B = 0.25 m is
            ' below 0.3048, so B becomes 0.3048. The default 0.3048 equals the minimum, so the
            ' strict less-than test passes it without a message.
            If DimMLLA_MP_B.Value < DimGapMin.Value Then
                MsgBox(installationAreaMessage, MsgBoxStyle.Exclamation, "Dimension Error")
                DimMLLA_MP_B.Value = DimGapMin.Value
            ElseIf DimMLLA_MP_B.Value > DimGapMax.Value Then
                MsgBox(installationAreaMessage, MsgBoxStyle.Exclamation, "Dimension Error")
                DimMLLA_MP_B.Value = DimGapMax.Value

            End If

            ' Guard on the body length L = A - 2*H/1.7 - 2*(A - A/1.08)/12, the span left after
            ' two H/1.7 cylinders and two (A - A/1.08)/12 cylinders at the ends. At defaults:
            ' 0.719582 - 0.080682 - 0.008884 = 0.630016. Body and Body2 share this guard and this
            ' length.
            If DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2 > 0 Then

                '-----------------------The Body_MAIN Cable Line String------------------------

                offset = New Vector(-(DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2) / 2, 0, -(DimMLLA_H.Value / 1.8) / 2 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)))
                ' The X offset of -L/2 centres the +X sweep of length L on the origin, from
                ' -0.315008 to 0.315008 at defaults. The Z offset -(H/1.8)/2 - H/9 simplifies to
                ' -7H/18 (-0.02667), putting Body's top at -H/9, exactly where Body2 begins.
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * trans2

                ' The freshly constructed matrix given to the helper here is not used by the
                ' projection below. The projection's placement comes from body.Transform alone.
                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'Cable Main Line String
                positionColl = New Collection(Of Position)

                ' Closed rectangle in the local YZ plane at X = 0, with the fifth point repeating
                ' the first to close it. It is W wide and H/1.8 tall (0.157988 by 0.0381), centred
                ' on the local origin, and the projection sweeps it along +X.
                positionColl.Add(New Position(0, -DimMLLA_W.Value / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 2, -(DimMLLA_H.Value / 1.8) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 2, DimMLLA_H.Value / 1.8 / 2, False))
                positionColl.Add(New Position(0, -DimMLLA_W.Value / 2, DimMLLA_H.Value / 1.8 / 2, False))
                positionColl.Add(New Position(0, -DimMLLA_W.Value / 2, -(DimMLLA_H.Value / 1.8) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), (DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Body") = body
            End If

            ' Same guard and length as Body. Body2 is the narrower strip, W/1.75 by H/9 (0.090279
            ' by 0.00762). Its centre at -H/18 places it from -H/9 to 0 in local Z, stacked
            ' directly on Body.
            If DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2 > 0 Then

                '-----------------------The Body LineString------------------------

                offset = New Vector(-(DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2) / 2, 0, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * trans2

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'Cable LINE String
                positionColl = New Collection(Of Position)

                ' The half-height (H - H/1.8 - (H - H/1.5))/2 reduces to H/18, 0.00381 at the
                ' default H, which gives the strip its H/9 thickness.
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.75 / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.75 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.75) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.75) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2, False))
                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), (DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Body2") = body


            End If

            ' H*1.8 > 0 holds for any positive H. Housing has a W/1.2 by 2H/9 profile (0.131657 by
            ' 0.01524) swept H*1.8 = 0.123444. Its X offset -H*1.8 + A/2 - 1.5*H/1.7 makes it end
            ' at A/2 - 1.5*H/1.7 = 0.299279, and its centre Z is -7H/9 (-0.05334).
            If DimMLLA_H.Value * 1.8 > 0 Then

                '-----------------------The Housing Line String------------------------

                offset = New Vector(-DimMLLA_H.Value * 1.8 + DimMLLA_A.Value / 2 - DimMLLA_H.Value / 1.7 * 1.5, 0, -((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2 - DimMLLA_H.Value / 1.5)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * trans2

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'Cable LINE String
                positionColl = New Collection(Of Position)

                ' Profile half-height ((H - H/1.5)/1.5)/2 is H/9. With the centre at -7H/9,
                ' Housing spans -8H/9 to -2H/3 in local Z, so its top is level with the LED's top.
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, -((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.2 / 2, -((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.2 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, -((DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 1.5) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.8, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Housing") = body

            End If

            ' LED exists only when A exceeds 4.14*H, because 1.8*2.3 = 4.14; at defaults its
            ' length is 0.719582 - 0.283921 = 0.435661. It starts at -A/2 + 1.5*H/1.7 = -0.299279,
            ' the mirror of where Housing ends, and runs to 0.136382.
            If DimMLLA_A.Value - DimMLLA_H.Value * 1.8 * 2.3 > 0 Then

                '-----------------------The LED LineString------------------------

                offset = New Vector(-DimMLLA_A.Value / 2 + DimMLLA_H.Value / 1.7 * 1.5, 0, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2 - DimMLLA_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * trans2

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'Cable LINE String
                positionColl = New Collection(Of Position)

                ' LED has a W/1.2 by H/3 profile centred at Z = H/6 - H = -5H/6 (-0.05715). It
                ' spans -H to -2H/3 in local Z, sharing its top level with Housing.
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.2 / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.2 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.2) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.5) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_A.Value - DimMLLA_H.Value * 1.8 * 2.3, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("LED") = body

            End If

            ' (A - A/1.08)/12 > 0 holds for any positive A. Terminal's length is 0.0044418 at
            ' defaults, and its radius (H/1.8 + H/9)/2 reduces to H/3 (0.02286). Its placement
            ' point is the +X end of Body, at L/2, and its Z offset of -H/3 matches the radius.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then

                offset = New Vector((DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2) / 2, 0, -(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * trans2

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'Port Cylinder Main_Terminal
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2,
                                        (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Terminal") = body
            End If

            ' Terminal2 sits at X = A/2 with radius 2H/9 (0.01524), length H/1.7 (0.040341) and
            ' centre Z -2H/9 - H/9 = -H/3, coaxial with Terminal. The lengths add up exactly: L/2
            ' + (A - A/1.08)/12 + H/1.7 = A/2, and at defaults 0.315008 + 0.004442 + 0.040341 =
            ' 0.359791.
            If DimMLLA_H.Value / 1.7 > 0 Then

                '--------The Port Cylinder Right_Terminal2----------------------

                offset = New Vector(DimMLLA_A.Value / 2, 0, -((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6)
                ' A half turn about Y reverses local X and Z. Terminal2 is the only +X end part
                ' built with this turn, and it starts at A/2 instead of at the end of Body.
                eulerAngles = New Vector(0, Math.PI, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * trans2

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'PORT Cylinder Right_Terminal2
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 2,
                                        DimMLLA_H.Value / 1.7)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Terminal2") = body

            End If

            ' Terminal3 mirrors Terminal at X = -L/2, with the same radius H/3 and length. Its
            ' half turn about Y reverses its local X so it extends toward -X from the end of Body.
            If (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 > 0 Then

                offset = New Vector(-(DimMLLA_A.Value - DimMLLA_H.Value / 1.7 * 2 - (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12 * 2) / 2, 0, -(DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * trans2

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'PORT Cylinder Third_Terminal3
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 2,
                                        (DimMLLA_A.Value - DimMLLA_A.Value / 1.08) / 12)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Terminal3") = body
            End If

            ' Terminal4 mirrors Terminal2 at X = -A/2 and uses zero angles, whereas Terminal2 at
            ' +A/2 carries the half turn about Y. Radius, length and Z match Terminal2.
            If DimMLLA_H.Value / 1.7 > 0 Then

                '--------The Port Cylinder Left_Terminal4----------------------

                offset = New Vector(-DimMLLA_A.Value / 2, 0, -((DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5) / 2 - (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 6)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * trans2

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'PORT Cylinder Left_Terminal4 
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, (DimMLLA_H.Value / 1.8 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5))) / 1.5 / 2,
                                        DimMLLA_H.Value / 1.7)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Terminal4") = body

            End If

            ' trans4 is an X shift that simplifies to B/2 - H*1.05/4, giving 0.1524 - 0.018002 =
            ' 0.134398 at defaults with B already clamped. All solids from Bolt through Mount3
            ' compose it as trans1 * (trans4 * trans2), so that group moves together when B
            ' changes.
            offset = New Vector((DimMLLA_H.Value * 1.05 / 4) / 2 - DimMLLA_H.Value * 1.05 / 4 - DimMLLA_H.Value * 1.05 / 4 / 2 + DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, 0)
            trans4 = GetTransformationMatrix(offset, eulerAngles)


            ' H*1.7 > 0 holds for any positive H. Bolt is a cylinder of radius (H/9 + H/18)/2 =
            ' H/12 (0.005715) and length 1.7*H (0.116586). Its Y offset is minus half that length
            ' (-0.058293), and its angles give a quarter turn about Z.
            If DimMLLA_H.Value * 1.7 > 0 Then

                '--------The Port Cylinder Bolt----------------------

                offset = New Vector(0, -DimMLLA_H.Value * 1.7 / 2, 0)

                eulerAngles = New Vector(0, 0, Math.PI / 2)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)


                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'PORT Cylinder Bolt
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2,
                                        DimMLLA_H.Value * 1.7)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Bolt") = body

            End If

            ' Bolt2 and Bolt3 use radius MP_H/20 (0.0054356) and length d = MP_H2 - MP_H
            ' (0.004572). They sit at Y = ±H/3 (±0.02286) and local Z -H + MP_H - d = 0.03556, and
            ' both are skipped when MP_H2 does not exceed MP_H.
            If DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value > 0 Then

                '--------The Port Cylinder Bolt2----------------------

                offset = New Vector(0, DimMLLA_H.Value / 3, -DimMLLA_H.Value + DimMLLA_MP_H.Value - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value))

                eulerAngles = New Vector(0, Math.PI / 2, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)


                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'PORT Cylinder Bolt2
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, DimMLLA_MP_H.Value / 10 / 2,
                                        DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Bolt2") = body


            End If

            ' Bolt3 is Bolt2 moved to Y = -H/3, with the same guard, size and quarter turn about
            ' Y.
            If DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value > 0 Then

                '--------The Port Cylinder Bolt3----------------------

                offset = New Vector(0, -DimMLLA_H.Value / 3, -DimMLLA_H.Value + DimMLLA_MP_H.Value - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value))

                eulerAngles = New Vector(0, Math.PI / 2, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)


                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'PORT Cylinder Bolt3
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, DimMLLA_MP_H.Value / 10 / 2,
                                        DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Bolt3") = body

            End If

            ' H*1.05/4 > 0 holds for any positive H. With t = H*1.05/4 (0.018002), the wide plate
            ' has an MP_W by d profile swept t along X starting at t/2. Its centre Z, -d/2 - H +
            ' MP_H2, puts its top at -H + MP_H2 (0.044704), which trans1 moves to exactly 0.
            If DimMLLA_H.Value * 1.05 / 4 > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, 0,
                                          -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 - DimMLLA_H.Value + DimMLLA_MP_H2.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -DimMLLA_MP_W.Value / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -DimMLLA_MP_W.Value / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -DimMLLA_MP_W.Value / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro") = body
            End If

            ' MagnaPro2 is a narrow strip MP_W/12 wide (0.027263), thickness d, centred at Y =
            ' -(MP_W/24 + MP_W2/2 + d) = -0.138853. Its centre Z, -d/2 - H + MP_H (0.037846), puts
            ' its top at -H + MP_H (0.040132), the wide plate's bottom face.
            If DimMLLA_H.Value * 1.05 / 4 > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, -(DimMLLA_MP_W.Value / 12) / 2 - DimMLLA_MP_W2.Value / 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value),
                                          -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals2
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 12 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 12 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro2") = body
            End If

            ' Guard t - d > 0 (0.013430 at defaults) also covers MagnaPro4, MagnaPro6 and
            ' MagnaPro7 and their mirrored copies. MagnaPro3 has a d wide by 2d tall profile swept
            ' t - d from X = t/2. It is centred at Y = -d/2 - MP_W2/2 (-0.122936) and Z = -d - H +
            ' MP_H (0.03556), hanging two thicknesses below the wide plate.
            If DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 - DimMLLA_MP_W2.Value / 2,
                                          -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals3
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro3") = body
            End If


            ' MagnaPro4 has a 2d wide by d tall profile centred at Y = d - MP_W2/2 (-0.116078) and
            ' Z = -1.5d - H + MP_H (0.033274). It starts at Y = -MP_W2/2, where MagnaPro3 ends,
            ' and occupies the lower half of MagnaPro3's height.
            If DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2 - DimMLLA_MP_W2.Value / 2,
                                          -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 1.5 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals4
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro4") = body
            End If

            ' MagnaPro5 is the +Y counterpart of MagnaPro2, centred at Y = MP_W/24 + MP_W2/2 + d
            ' (0.138853). It has the same Z and size as MagnaPro2 but zero X offset.
            If DimMLLA_H.Value * 1.05 / 4 > 0 Then

                offset = New Vector(0, DimMLLA_MP_W.Value / 12 / 2 + DimMLLA_MP_W2.Value / 2 + (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value),
                                          -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals5
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 12 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 12 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro5") = body
            End If

            If DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                ' MagnaPro6 is the +Y counterpart of MagnaPro3, centred at Y = d/2 + MP_W2/2
                ' (0.122936), with the same size, Z and sweep.
                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 + DimMLLA_MP_W2.Value / 2,
                                          -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals6
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro6") = body
            End If

            'Center Left Port

            If DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                ' MagnaPro7 is the +Y counterpart of MagnaPro4, centred at Y = MP_W2/2 - d
                ' (0.116078) and ending at Y = +MP_W2/2, where MagnaPro6 begins.
                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2 + DimMLLA_MP_W2.Value / 2,
                                          -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 1.5 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals7
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro7") = body
            End If

            ' Guard 2t - d > 0 (0.031433 at defaults). The lower plate is MP_W2/1.16 wide
            ' (0.208017) and d thick. Its X offset -(2t - d)/2 + (t - d)/2 reduces to -t/2, so it
            ' runs from -t/2 to 1.5t - d, ending level with MagnaPro3 at 0.022431.
            If DimMLLA_H.Value * 1.05 / 4 * 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                ' Centre Z -2.5d - H + MP_H (0.028702) puts the plate's top at 0.030988, the
                ' bottom of MagnaPro3 and MagnaPro4.
                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4 * 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value)) / 2 + (DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value)) / 2, 0,
                                          -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2.5 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals8
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_W2.Value / 1.16) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W2.Value / 1.16 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W2.Value / 1.16 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W2.Value / 1.16) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W2.Value / 1.16) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), (DimMLLA_H.Value * 1.05 / 4) * 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro8") = body
            End If


            Dim cornernerDivisionart8 As Boolean = True


            ' The trapezoid has no guard, so it is built for every input set. Its X offset -t/2 +
            ' 2t - d/2 is 1.5t - d/2 (0.024718), and its Z is -H + MP_H (0.040132), the level of
            ' the wide plate's bottom face.
            offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, 0,
                                   -DimMLLA_H.Value + DimMLLA_MP_H.Value)
            ' Angles (0, pi/2, pi/2) combine a quarter turn about Y with one about Z, applied in
            ' GetTransformationMatrix's Z-Y-X order.
            eulerAngles = New Vector(0, Math.PI / 2, Math.PI / 2)
            trans2 = GetTransformationMatrix(offset, eulerAngles)

            'Transform to equipment matrix
            Dim actualTransMain8 As Matrix4X4 = trans1 * (trans4 * trans2)

            oSGHelper.SetActiveMatrix(New Matrix4X4())

            ' The last size argument is MP_H - H minus (H - H/1.8 - (H - H/1.637) + H/36), which
            ' gives 0.040132 - 0.005699 = 0.034433 at defaults. After creation, the solid is moved
            ' by actualTransMain8 times a fixed matrix whose rows are the unit vectors Y, Z and X.
            ' That fixed matrix is a cyclic axis swap with no scale or shift.
            body = oSGHelper.CreateTrapezoid(Me.OccurrenceConnection,
                                            DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value,
                                            DimMLLA_MP_W2.Value,
                                            DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value,
                                            DimMLLA_MP_W2.Value / 1.5,
                                            DimMLLA_MP_H.Value - DimMLLA_H.Value - (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.637) + DimMLLA_H.Value / 36),
                                            True)
            ' orient the taper
            body.Transform(actualTransMain8 * New Matrix4X4(New Double() {0, 1, 0, 0,
                                                                      0, 0, 1, 0,
                                                                      1, 0, 0, 0,
                                                                      0, 0, 0, 1}, True))
            SimplePhysical.Outputs("MagnaPro9") = body


            ' H*1.05 > 0 holds for any positive H. Mount is a flat plate W/1.6 wide (0.098743) and
            ' H/12 thick (0.005715) swept H*1.05 (0.072009). The X offset of minus half its length
            ' centres it on the trans4 origin, and Z = H/24 places it from 0 to H/12 in local Z.
            If DimMLLA_H.Value * 1.05 > 0 Then

                '--------The Mount----------------------

                offset = New Vector(-(DimMLLA_H.Value * 1.05) / 2, 0, DimMLLA_H.Value / 12 / 2)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.6) / 2, -(DimMLLA_H.Value / 12) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.6 / 2, -(DimMLLA_H.Value / 12) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.6 / 2, DimMLLA_H.Value / 12 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.6) / 2, DimMLLA_H.Value / 12 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.6) / 2, -(DimMLLA_H.Value / 12) / 2, False))
                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Mount") = body

            End If

            ' Mount2 is an upright side plate H/12 thick and H/6 tall (0.01143, equal to the Bolt
            ' diameter). It is centred at Y = H/24 + W/3.2 (0.052229), so its inner face lies at
            ' W/3.2, the edge of the Mount plate.
            If DimMLLA_H.Value * 1.05 > 0 Then

                '--------The Mount2----------------------

                offset = New Vector(-(DimMLLA_H.Value * 1.05) / 2, DimMLLA_H.Value / 12 / 2 + DimMLLA_W.Value / 1.6 / 2, 0)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                positionColl = New Collection(Of Position)

                ' The recurring expression (H - H/1.8 - (H - H/1.5) + H/18) is H/9 + H/18 = H/6.
                ' The profile therefore spans ±H/12 in Z, centred on the local origin.
                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_H.Value / 12 / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_H.Value / 12 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))


                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Mount2") = body

            End If

            ' Mount3 is Mount2 moved to Y = -(H/24 + W/3.2), with the same profile and length.
            If DimMLLA_H.Value * 1.05 > 0 Then

                '--------The Mount3----------------------

                offset = New Vector(-(DimMLLA_H.Value * 1.05) / 2, -(DimMLLA_H.Value / 12) / 2 - DimMLLA_W.Value / 1.6 / 2, 0)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans4 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_H.Value / 12 / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_H.Value / 12 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))


                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Mount3") = body

            End If

            ' trans5 is an X shift of H*1.05/4 - B/2 (-0.134398), the negative of trans4's shift,
            ' combined with a half turn about Z that reverses X and Y. The second set reuses the
            ' first set's local offsets, so it is the first set turned half round about Z. For
            ' example, a local X of +t/2 lands at -0.134398 - t/2.
            offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4 + DimMLLA_H.Value * 1.05 / 4 / 2 - DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, Math.PI)
            trans5 = GetTransformationMatrix(offset, eulerAngles)


            ' Bolt4 to Bolt6, MagnaPro10 to MagnaPro18 and Mount4 to Mount6 repeat Bolt to Mount3
            ' with identical guards, sizes and local offsets. Only trans5 replaces trans4, so
            ' editing a part in one set needs the matching edit in the other.
            If DimMLLA_H.Value * 1.7 > 0 Then

                '--------The Port Cylinder Bolt4----------------------

                offset = New Vector(0, -DimMLLA_H.Value * 1.7 / 2, 0)

                eulerAngles = New Vector(0, 0, Math.PI / 2)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)


                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'PORT Cylinder Bolt4
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2,
                                            DimMLLA_H.Value * 1.7)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Bolt4") = body

            End If

            ' Bolt5 matches Bolt2 and is skipped when MP_H2 does not exceed MP_H. The half turn in
            ' trans5 carries its +H/3 Y offset to the -Y side.
            If DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value > 0 Then

                '--------The Port Cylinder Bolt5----------------------

                offset = New Vector(0, DimMLLA_H.Value / 3, -DimMLLA_H.Value + DimMLLA_MP_H.Value - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value))

                eulerAngles = New Vector(0, Math.PI / 2, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'PORT Cylinder Bolt5
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, DimMLLA_MP_H.Value / 10 / 2,
                                            DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Bolt5") = body


            End If

            If DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value > 0 Then

                '--------The Port Cylinder Bolt6----------------------

                offset = New Vector(0, -DimMLLA_H.Value / 3, -DimMLLA_H.Value + DimMLLA_MP_H.Value - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value))

                eulerAngles = New Vector(0, Math.PI / 2, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)


                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'PORT Cylinder Bolt6
                body = oSGHelper.CreateCylinder(Me.OccurrenceConnection, DimMLLA_MP_H.Value / 10 / 2,
                                            DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Bolt6") = body

            End If

            ' MagnaPro10 matches the wide plate MagnaPro. Its local top at -H + MP_H2 again lands
            ' at Z = 0 after trans1.
            If DimMLLA_H.Value * 1.05 / 4 > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, 0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 - DimMLLA_H.Value + DimMLLA_MP_H2.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals10
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -DimMLLA_MP_W.Value / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -DimMLLA_MP_W.Value / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -DimMLLA_MP_W.Value / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro10") = body
            End If

            ' MagnaPro11 and MagnaPro14 are the narrow outer strips of this set, matching
            ' MagnaPro2 and MagnaPro5, including MagnaPro14's zero X offset.
            If DimMLLA_H.Value * 1.05 / 4 > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, -(DimMLLA_MP_W.Value / 12) / 2 - DimMLLA_MP_W2.Value / 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals11
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 12 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 12 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro11") = body
            End If

            ' MagnaPro12, MagnaPro13, MagnaPro15 and MagnaPro16 match MagnaPro3, MagnaPro4,
            ' MagnaPro6 and MagnaPro7 under the same t - d > 0 guard.
            If DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 - DimMLLA_MP_W2.Value / 2,
                                           -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals12
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro12") = body
            End If


            If DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2 - DimMLLA_MP_W2.Value / 2,
                                           -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 1.5 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals13
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro13") = body
            End If

            If DimMLLA_H.Value * 1.05 / 4 > 0 Then

                offset = New Vector(0, DimMLLA_MP_W.Value / 12 / 2 + DimMLLA_MP_W2.Value / 2 + (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value),
                                           -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals14
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 12 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W.Value / 12 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W.Value / 12) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro14") = body
            End If

            If DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2 + DimMLLA_MP_W2.Value / 2,
                                           -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals15
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro15") = body
            End If

            'Center Left Port

            If DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2 + DimMLLA_MP_W2.Value / 2,
                                           -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 1.5 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals16
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -((DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro16") = body
            End If

            ' MagnaPro17 matches the lower plate MagnaPro8: width MP_W2/1.16, length 2t - d,
            ' starting at local X = -t/2.
            If DimMLLA_H.Value * 1.05 / 4 * 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) > 0 Then

                offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4 * 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value)) / 2 + (DimMLLA_H.Value * 1.05 / 4 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value)) / 2, 0,
                                           -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) * 2.5 - DimMLLA_H.Value + DimMLLA_MP_H.Value)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                'ThirdPortTerminals17
                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_MP_W2.Value / 1.16) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W2.Value / 1.16 / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_MP_W2.Value / 1.16 / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W2.Value / 1.16) / 2, (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_MP_W2.Value / 1.16) / 2, -(DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, False))

                bodyLineString1 = New LineString3d(positionColl)
                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), (DimMLLA_H.Value * 1.05 / 4) * 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value), True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                'Create Surface Output
                SimplePhysical.Outputs("MagnaPro17") = body
            End If

            Dim cornernerDivisionart17 As Boolean = True


            ' This is the second unconditional trapezoid. Its offset, angles, sizes and axis-swap
            ' matrix are identical to MagnaPro9's, and only trans5 differs.
            offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 2 - (DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value) / 2, 0,
                                   -DimMLLA_H.Value + DimMLLA_MP_H.Value)
            eulerAngles = New Vector(0, Math.PI / 2, Math.PI / 2)
            trans2 = GetTransformationMatrix(offset, eulerAngles)

            'Transform to equipment matrix
            Dim actualTransMain17 As Matrix4X4 = trans1 * (trans5 * trans2)

            oSGHelper.SetActiveMatrix(New Matrix4X4())

            body = oSGHelper.CreateTrapezoid(Me.OccurrenceConnection,
                                            DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value,
                                            DimMLLA_MP_W2.Value,
                                            DimMLLA_MP_H2.Value - DimMLLA_MP_H.Value,
                                            DimMLLA_MP_W2.Value / 1.5,
                                            DimMLLA_MP_H.Value - DimMLLA_H.Value - (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.637) + DimMLLA_H.Value / 36),
                                            True)
            ' orient the taper
            body.Transform(actualTransMain17 * New Matrix4X4(New Double() {0, 1, 0, 0,
                                                                      0, 0, 1, 0,
                                                                      1, 0, 0, 0,
                                                                      0, 0, 0, 1}, True))
            SimplePhysical.Outputs("MagnaPro18") = body


            ' Mount4 to Mount6 match Mount to Mount3 and share the guard H*1.05 > 0, so they are
            ' built for any positive H.
            If DimMLLA_H.Value * 1.05 > 0 Then

                '--------The Mount4----------------------

                offset = New Vector(-(DimMLLA_H.Value * 1.05) / 2, 0, DimMLLA_H.Value / 12 / 2)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.6) / 2, -(DimMLLA_H.Value / 12) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.6 / 2, -(DimMLLA_H.Value / 12) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_W.Value / 1.6 / 2, DimMLLA_H.Value / 12 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.6) / 2, DimMLLA_H.Value / 12 / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_W.Value / 1.6) / 2, -(DimMLLA_H.Value / 12) / 2, False))
                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Mount4") = body

            End If

            If DimMLLA_H.Value * 1.05 > 0 Then

                '--------The Mount5----------------------

                offset = New Vector(-(DimMLLA_H.Value * 1.05) / 2, DimMLLA_H.Value / 12 / 2 + DimMLLA_W.Value / 1.6 / 2, 0)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_H.Value / 12 / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_H.Value / 12 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))


                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Mount5") = body

            End If

            If DimMLLA_H.Value * 1.05 > 0 Then

                '--------The Mount6----------------------

                offset = New Vector(-(DimMLLA_H.Value * 1.05) / 2, -(DimMLLA_H.Value / 12) / 2 - DimMLLA_W.Value / 1.6 / 2, 0)
                eulerAngles = New Vector(0, 0, 0)
                trans2 = GetTransformationMatrix(offset, eulerAngles)

                'Transform to equipment matrix
                Dim actualTransMain As Matrix4X4 = trans1 * (trans5 * trans2)

                Dim aMatrix As New Matrix4X4()
                oSGHelper.SetActiveMatrix(aMatrix)

                positionColl = New Collection(Of Position)

                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_H.Value / 12 / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, DimMLLA_H.Value / 12 / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))
                positionColl.Add(New Position(0, -(DimMLLA_H.Value / 12) / 2, -(DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 18) / 2, False))


                bodyLineString1 = New LineString3d(positionColl)

                ' Create Projection from line string
                body = New Projection3d(bodyLineString1, New Vector(1, 0, 0), DimMLLA_H.Value * 1.05, True)

                'Transform column to equipment position
                body.Transform(actualTransMain)

                SimplePhysical.Outputs("Mount6") = body

            End If


            offset = New Vector(0, 0, DimMLLA_H.Value - DimMLLA_MP_H2.Value)
            eulerAngles = New Vector(0, 0, 0)
            trans1 = GetTransformationMatrix(offset, eulerAngles)

            offset = New Vector((DimMLLA_H.Value * 1.05 / 4) / 2 - DimMLLA_H.Value * 1.05 / 4 - DimMLLA_H.Value * 1.05 / 4 / 2 + DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, 0)
            trans4 = GetTransformationMatrix(offset, eulerAngles)


            offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4 + DimMLLA_H.Value * 1.05 / 4 / 2 - DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, Math.PI)
            trans5 = GetTransformationMatrix(offset, eulerAngles)

            offset = New Vector(0, 0, DimMLLA_H.Value - DimMLLA_MP_H2.Value)
            eulerAngles = New Vector(0, 0, 0)
            trans1 = GetTransformationMatrix(offset, eulerAngles)

            offset = New Vector((DimMLLA_H.Value * 1.05 / 4) / 2 - DimMLLA_H.Value * 1.05 / 4 - DimMLLA_H.Value * 1.05 / 4 / 2 + DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, 0)
            trans4 = GetTransformationMatrix(offset, eulerAngles)


            offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4 + DimMLLA_H.Value * 1.05 / 4 / 2 - DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, Math.PI)
            trans5 = GetTransformationMatrix(offset, eulerAngles)

            offset = New Vector(0, 0, DimMLLA_H.Value - DimMLLA_MP_H2.Value)
            eulerAngles = New Vector(0, 0, 0)
            trans1 = GetTransformationMatrix(offset, eulerAngles)

            offset = New Vector((DimMLLA_H.Value * 1.05 / 4) / 2 - DimMLLA_H.Value * 1.05 / 4 - DimMLLA_H.Value * 1.05 / 4 / 2 + DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, 0)
            trans4 = GetTransformationMatrix(offset, eulerAngles)


            offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4 + DimMLLA_H.Value * 1.05 / 4 / 2 - DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, Math.PI)
            trans5 = GetTransformationMatrix(offset, eulerAngles)

            offset = New Vector(0, 0, DimMLLA_H.Value - DimMLLA_MP_H2.Value)
            eulerAngles = New Vector(0, 0, 0)
            trans1 = GetTransformationMatrix(offset, eulerAngles)

            offset = New Vector((DimMLLA_H.Value * 1.05 / 4) / 2 - DimMLLA_H.Value * 1.05 / 4 - DimMLLA_H.Value * 1.05 / 4 / 2 + DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, 0)
            trans4 = GetTransformationMatrix(offset, eulerAngles)


            offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4 + DimMLLA_H.Value * 1.05 / 4 / 2 - DimMLLA_MP_B.Value / 2, 0, 0)
            eulerAngles = New Vector(0, 0, Math.PI)
            trans5 = GetTransformationMatrix(offset, eulerAngles)

            offset = New Vector(0, 0, DimMLLA_H.Value - DimMLLA_MP_H2.Value)
            eulerAngles = New Vector(0, 0, 0)
            trans1 = GetTransformationMatrix(offset, eulerAngles)

            offset = New Vector((DimMLLA_H.Value * 1.05 / 4) / 2 - DimMLLA_H.Value * 1.05 / 4 - DimMLLA_H.Value * 1.05 / 4 / 2 + DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, 0)
            trans4 = GetTransformationMatrix(offset, eulerAngles)


            offset = New Vector(-(DimMLLA_H.Value * 1.05 / 4) / 2 + DimMLLA_H.Value * 1.05 / 4 + DimMLLA_H.Value * 1.05 / 4 / 2 - DimMLLA_MP_B.Value / 2, 0, 0)

            eulerAngles = New Vector(0, 0, Math.PI)
            trans5 = GetTransformationMatrix(offset, eulerAngles)


        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace.
            Throw
        End Try
    End Sub
#End Region


#Region "Evaluate"
    ''' <summary>
    ''' The three outputs are handled one after another in the same way: an output the user deleted
    ''' is left alone, a missing one is created, and an existing one is recomputed only while the
    ''' user has not taken control of it.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' _equipment must be assigned before any Create or Evaluate port call, because those
            ' read _equipment.Part.PartNumber and _equipment.Matrix.
            _equipment = Me.Occurrence

            '-------------------------------------
            ' Evaluate DatumPoint1 Output
            '-------------------------------------
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' The Create method calls the matching Evaluate method itself, so a new output is
                ' positioned at once. An existing output under user control keeps its current
                ' placement.
                If DatumPoint1.Output Is Nothing Then
                    ' Create the custom interface output if it is nothing
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' An output may be deleted independently exactly while its behaviour is under user
                ' control, and this is reassessed on every evaluation.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If


            '-------------------------------------
            ' Evaluate CablePort1 Output
            '-------------------------------------
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If


            '-------------------------------------
            ' Evaluate CablePort2 Output
            '-------------------------------------
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region


#Region "CablePorts"

    ''' <summary>
    ''' Makes cable port number 1 on the occurrence, passing the part number of _equipment. It
    ''' places the port through EvaluateCablePort1 before returning it to be stored in
    ''' CablePort1.Output.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject


        Dim newCablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        newCablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        'Set properties on the output object
        Dim outputObject As BusinessObject = newCablePort

        EvaluateCablePort1(outputObject)

        Return outputObject
    End Function

    ''' <summary>
    ''' Places port 1 at the +X end. The local offset is premultiplied by the equipment's own
    ''' matrix, so Location and NormalVector come out in model coordinates, whereas the solids in
    ''' ConstructOutputs are never multiplied by that matrix.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)


        'Set properties on the output object
        Dim port1 As CablePort = businessObject

        port1.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim halfLength As Double = DimMLLA_A.Value / 2


        Dim trans2 As Matrix4X4
        Dim offset As Vector
        Dim eulerAngles As Vector

        ' Z = -MP_H2 + H/3 + H/3.6 + H/18 reduces to 2H/3 - MP_H2 (-0.067564 at defaults). That is
        ' the height of the end cylinders' axis after trans1 (H - MP_H2 - H/3), and X = A/2
        ' (0.359791) is the far end of Terminal2.
        offset = New Vector(halfLength, 0, -DimMLLA_MP_H2.Value + (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 1.8 / 2 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2)
        eulerAngles = New Vector(0, 0, 0)
        trans2 = GetTransformationMatrix(offset, eulerAngles)
        Dim actualTransMain As Matrix4X4 = _equipment.Matrix
        'Transform to equipment matrix
        Dim actualMatrix As Matrix4X4 = actualTransMain * trans2


        ' The port's position is the origin of the composed matrix. With zero angles, its normal
        ' is the equipment's own X axis.
        port1.Location = actualMatrix.Origin
        port1.NormalVector = actualMatrix.XAxis

    End Sub

    ''' <summary>
    ''' Same steps as CreateCablePort1, but for port number 2, placed by EvaluateCablePort2 and
    ''' stored in CablePort2.Output.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject


        Dim newCablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)

        newCablePort.PortConstraint.ReferenceGeometry = CablePort2.Output

        'Set properties on the output object
        Dim outputObject As BusinessObject = newCablePort

        EvaluateCablePort2(outputObject)

        Return outputObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)


        'Set properties on the output object
        Dim port2 As CablePort = businessObject

        port2.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim halfLength As Double = DimMLLA_A.Value / 2


        Dim trans2 As Matrix4X4
        Dim offset As Vector
        Dim eulerAngles As Vector

        ' Only the sign of X differs from port 1, giving -A/2. The angles are also zero, so port 2
        ' receives the same normal as port 1, the equipment's X axis.
        offset = New Vector(-halfLength, 0, -DimMLLA_MP_H2.Value + (DimMLLA_H.Value - DimMLLA_H.Value / 1.5) + DimMLLA_H.Value / 1.8 / 2 + (DimMLLA_H.Value - DimMLLA_H.Value / 1.8 - (DimMLLA_H.Value - DimMLLA_H.Value / 1.5)) / 2)
        eulerAngles = New Vector(0, 0, 0)
        trans2 = GetTransformationMatrix(offset, eulerAngles)
        Dim actualTransMain As Matrix4X4 = _equipment.Matrix
        'Transform to equipment matrix
        Dim actualMatrix As Matrix4X4 = actualTransMain * trans2


        port2.Location = actualMatrix.Origin
        port2.NormalVector = actualMatrix.XAxis

    End Sub

#End Region


#Region "DatumPoint1"

    ''' <summary>
    ''' Creates the datum shape at the local origin and then sets its relative position through
    ''' EvaluateDatumPoint1, the same call an update uses. A new shape and an updated one therefore
    ''' end in the same place.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        'Get position of datum shape
        Dim datumPosition As Position

        datumPosition = New Position(0, 0, 0)
        Dim datumShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), datumPosition, False)

        'Set properties on the output object
        Dim outputObject As BusinessObject = datumShape

        EvaluateDatumPoint1(outputObject)

        Return outputObject
    End Function

    ''' <summary>
    ''' Pins the datum shape to (0, 0, 0) relative to its parent each time it is evaluated. It is
    ''' not evaluated when the user controls its behaviour.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        'Get position of datum point
        Dim shapePosition As Position
        shapePosition = New Position(0, 0, 0)
        'Set properties on the output object
        Dim datumShape As GenericShape = businessObject

        SetChildPositonRelativeToParent(datumShape, shapePosition)

    End Sub

    Private Function ArcTan(ByVal d As Double) As Double

        Return Math.Atan(d)
    End Function

#End Region


    Private Class PipingPort
        Public EndPractice As Int64
        Public EndPreparation As Int64
        Public EndStandard As Int64
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        Public FlangeProjection As Double
        Public FlangeProjectionOrSocketOffset As Double
        Public FlowDirection As Int64
        Public ID As String
        Public LinerThicknessAtFaceOfFlange As Double
        Public LinerThicknessAtInsideDiameter As Double
        Public NPD As Double
        Public NPDUnitType As String
        Public PipingInsideDiameter As Double
        Public PipingOutsideDiameter As Double
        Public PipingPointBasis As Int64
        Public PortIndex As Int64
        Public PressureRating As Int64
        Public RaisedFaceOrSocketDiameter As Double
        Public RatingPractice As Int64
        Public ReinforcedWallThickness As Double
        Public SchedulePractice As Int64
        Public ScheduleThickness As Int64
        Public SeatingDepth As Double
        Public SeatingOrGrooveOrSocketDepth As Double
        Public TerminationClass As Int64
        Public TerminationSubClass As Int64
        Public WallThicknessOrGrooveSetback As Double

        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            If pipePortDef.TerminationClass = 5 Then
                ' For groove-end lines FlangeProjection has a special meaning:
                ' The distance from the center to the start of the groove with a value of 0 interpreted as face of flange
                ' For PCF really FlangeProjection is always equal to zero. This is because the groove is placed on a nozzle.
                ' This is different for flanged/welded end ports where the nozzle could have a height and the socket
                ' offset is the distance from the face of the port/nozzle to the face of the flange.
                ' Sp3d users are encouraged to use the SeatingDepth parameter instead like the PCF parameter SEATING_DEPTH.
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            FlowDirection = CInt(pipePortDef.FlowDirection)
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

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
