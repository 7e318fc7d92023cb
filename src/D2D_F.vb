' Builds a parametric equipment symbol in which 17 dimension inputs drive both the body solids and
' the cable port positions. ConstructOutputs makes boxes (closed rectangles swept along local X)
' and cylinders. Each one is placed by a matrix from GetTransformationMatrix combined with one
' shared turn, then stored in the SimplePhysical aspect, and any shape whose size test is not
' positive is left out. EvaluateAssembly then visits the datum point and thirteen cable ports in
' output-index order, creating missing ones and re-placing those the user has not taken over. Port
' placement reads _equipment, which EvaluateAssembly sets first, and uses the equipment's own
' matrix instead of the shared turn.
Imports System
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

'''<summary>
''' Top-level symbol class for EquipmentAssemblyClass.
''' </summary>
<VariableOutputs> _
<SymbolVersion("1.0.0.0")> _
<CacheOption(Ingr.SP3D.Common.Middle.CacheOptionType.Dynamic)> _
Public Class D2D_F : Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    '''<summary>
    '''Equipment class of the occurrence
    '''</summary>
    Private _equipment As Equipment

#Region "Inputs of D2D_F"
    ''' <summary>
    ''' Input 1 is the catalog part, and inputs 2 to 18 are dimensions. Each attribute gives index,
    ''' name, description and default value, and the worked numbers in the comments below use these
    ''' defaults.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' DimGenA1, B1, D1, E1, F1 and G1 are read only by the cable port placements. DimGenC1 also
    ''' shapes the body: DimPnlL − DimGenC1 is the bolt plate depth (0.00635 by default) and
    ''' 2·DimGenC1 is the depth of LowerBox and UpperBox (0.1905).
    ''' </summary>
    <InputDoubleAttribute(2, "DimGenA1", "A1", 0.124968)> _
    Public DimGenA1 As InputDouble
    <InputDoubleAttribute(3, "DimGenB1", "B1", 0.047244)> _
    Public DimGenB1 As InputDouble
    <InputDoubleAttribute(4, "DimGenC1", "C1", 0.09525)> _
    Public DimGenC1 As InputDouble
    <InputDoubleAttribute(5, "DimGenD1", "D1", 0.077724)> _
    Public DimGenD1 As InputDouble
    <InputDoubleAttribute(6, "DimGenE1", "E1", 0.2032)> _
    Public DimGenE1 As InputDouble
    <InputDoubleAttribute(7, "DimGenF1", "F1", 0.168402)> _
    Public DimGenF1 As InputDouble
    <InputDoubleAttribute(8, "DimGenG1", "G1", 0.090678)> _
    Public DimGenG1 As InputDouble
    ''' <summary>
    ''' Measured up from the bottom reference −DimPnlH3/2, DimH_LU sets the centre of the upper
    ''' boxes at −DimPnlH3/2 + DimH_LU − DimH_U/2 (0.778383 by default). Less DimPnlH/4, it also
    ''' sets the height of cable ports 1 and 4 to 12 (0.95377).
    ''' </summary>
    <InputDoubleAttribute(9, "DimH_LU", "Panel Low to Upper Height", 1.53035)> _
    Public DimH_LU As InputDouble
    ''' <summary>
    ''' DimH_LU2 is read only by cable ports 2 and 3, where it is added above the height of the
    ''' second bolt row.
    ''' </summary>
    <InputDoubleAttribute(10, "DimH_LU2", "Panel Low to Upper Height2", 0.493014)> _
    Public DimH_LU2 As InputDouble
    ''' <summary>
    ''' DimH_U sets the upper box heights. One eighth of it (0.054959) is both the bolt plate and
    ''' hinge profile height and the length of the Hinge3 and Hinge4 cylinders.
    ''' </summary>
    <InputDoubleAttribute(11, "DimH_U", "Panel Upper Height", 0.439674)> _
    Public DimH_U As InputDouble
    ''' <summary>
    ''' DimPnlH is used mostly as a fraction. PnlH/2 trims the LowerBox and UpperBox sizes, PnlH/4
    ''' and PnlH/6 set back offsets and slab depths, and PnlH itself lifts the first bolt row above
    ''' the bottom.
    ''' </summary>
    <InputDoubleAttribute(12, "DimPnlH", "Panel Low Height", 0.1778)> _
    Public DimPnlH As InputDouble
    ''' <summary>
    ''' DimPnlH2 is the vertical step from the first bolt and hinge row to the second
    ''' (BoltPlacement3, BoltPlacement4, Hinge2), and it also enters the height of cable ports 2 and
    ''' 3.
    ''' </summary>
    <InputDoubleAttribute(13, "DimPnlH2", "Panel Low Height2", 0.71755)> _
    Public DimPnlH2 As InputDouble
    ''' <summary>
    ''' DimPnlH3 is the lower body height. LowerBox is centred on y = 0, so −DimPnlH3/2 serves as
    ''' the bottom reference for the rows of parts and for the ports.
    ''' </summary>
    <InputDoubleAttribute(14, "DimPnlH3", "Panel Low Height3", 1.06426)> _
    Public DimPnlH3 As InputDouble
    ''' <summary>
    ''' DimPnlL is the bolt plate sweep length and the unit for the depth stack: LowerBox2 and
    ''' LowerBox3 are each DimPnlL/3 deep, and the hinges are 2.5/3 of DimPnlL long.
    ''' </summary>
    <InputDoubleAttribute(15, "DimPnlL", "Panel Low Length", 0.1016)> _
    Public DimPnlL As InputDouble
    ''' <summary>
    ''' DimPnlL2 is the overall depth. UpperBox3, UpperBox2, Hinge3, Hinge4 and the tagouts are set
    ''' back from it, and LowerBox4 takes half of what remains after 2·DimPnlL + 2·DimPnlL/3.
    ''' </summary>
    <InputDoubleAttribute(16, "DimPnlL2", "Panel Low Length2", 0.3048)> _
    Public DimPnlL2 As InputDouble
    ''' <summary>
    ''' DimPnlW is the full sweep of LowerBox2, LowerBox3, UpperBox2 and UpperBox3. LowerBox and
    ''' UpperBox use DimPnlW − DimPnlH/2 (0.51816), and the bolt columns sit at ±DimPnlW/1.8.
    ''' </summary>
    <InputDoubleAttribute(17, "DimPnlW", "Panel Low Width", 0.60706)> _
    Public DimPnlW As InputDouble
    ''' <summary>
    ''' DimPnlW2 is half the width of LowerBox4, twice the side offset of the two tagouts (±0.0762),
    ''' and the X offset of cable port 13.
    ''' </summary>
    <InputDoubleAttribute(18, "DimPnlW2", "Panel Low Width2", 0.1524)> _
    Public DimPnlW2 As InputDouble
#End Region


#Region "Outputs of D2D_F"
    ''' <summary>
    ''' Output indexes run 1 to 14 in the order DatumPoint1, CablePort1, CablePort10 to 13, then
    ''' CablePort2 to 9, and EvaluateAssembly visits them in that same order. Each output field
    ''' pairs with a Create and an Evaluate method below.
    ''' </summary>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.IsCustom)> <AssemblyOutput(1, "DatumPoint1")> _
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Every cable port output carries the same IJNOZZLEORIENTATION marking, while the datum point
    ''' alone is marked as custom on IJUADATUMSHAPE.
    ''' </summary>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(2, "CablePort1")> _
    Public CablePort1 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(3, "CablePort10")> _
    Public CablePort10 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(4, "CablePort11")> _
    Public CablePort11 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(5, "CablePort12")> _
    Public CablePort12 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(6, "CablePort13")> _
    Public CablePort13 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(7, "CablePort2")> _
    Public CablePort2 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(8, "CablePort3")> _
    Public CablePort3 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(9, "CablePort4")> _
    Public CablePort4 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(10, "CablePort5")> _
    Public CablePort5 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(11, "CablePort6")> _
    Public CablePort6 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(12, "CablePort7")> _
    Public CablePort7 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(13, "CablePort8")> _
    Public CablePort8 As AssemblyOutput
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.WasCustomButResetToReference)> <AssemblyOutput(14, "CablePort9")> _
    Public CablePort9 As AssemblyOutput
#End Region

#Region "BoundedBox"
    ''' <summary>
    ''' Every solid built in ConstructOutputs is put into this aspect's Outputs under a fixed key,
    ''' and a part whose size test fails is not added.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition
#End Region



    ''' <summary>
    ''' Converts Euler angles in radians to a unit quaternion and then to a 4×4
    ''' rotation-plus-translation matrix. With all angles zero the quaternion is (1, 0, 0, 0), so
    ''' the result is a pure translation; most parts below are placed this way.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Quaternions use half angles, so each angle is halved before taking sine and cosine; an
        ' angle of 3π/2, for example, gives sine 0.7071 and cosine −0.7071.
        Dim shy As Double = Math.Sin(eulerAngles.Y / 2)
        Dim chy As Double = Math.Cos(eulerAngles.Y / 2)
        Dim shz As Double = Math.Sin(eulerAngles.Z / 2)
        Dim chz As Double = Math.Cos(eulerAngles.Z / 2)
        Dim shx As Double = Math.Sin(eulerAngles.X / 2)
        Dim chx As Double = Math.Cos(eulerAngles.X / 2)
        Dim chychz As Double = chy * chz
        Dim shyshz As Double = shy * shz

        ' q0 to q3 combine the three single-axis turns into one quaternion, reusing the shared
        ' products chy·chz and shy·shz.
        Dim q1 As Double = shx * chychz - chx * shyshz
        Dim q2 As Double = chx * shy * chz + shx * chy * shz
        Dim q3 As Double = chx * chy * shz - shx * shy * chz
        Dim q0 As Double = chx * chychz + shx * shyshz

        ' Elements 0–2, 4–6 and 8–10 hold the images of the X, Y and Z axes, elements 3, 7 and 11
        ' are zero, 12–14 hold the translation and 15 is one.
        Dim matrix As New Matrix4X4

        ' For angles (0, 0, π/2) the quaternion is (0.7071, 0, 0, 0.7071). That gives elements 0–2
        ' = (0, 1, 0), 4–6 = (−1, 0, 0) and 8–10 = (0, 0, 1), so X is turned onto Y.
        matrix.SetIndexValue(0, (q0 * q0) + (q1 * q1) - (q2 * q2) - (q3 * q3))
        matrix.SetIndexValue(1, (2 * ((q1 * q2) + (q0 * q3))))
        matrix.SetIndexValue(2, (2 * ((q1 * q3) - (q0 * q2))))
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, (2 * ((q1 * q2) - (q0 * q3))))
        matrix.SetIndexValue(5, (q0 * q0) - (q1 * q1) + (q2 * q2) - (q3 * q3))
        matrix.SetIndexValue(6, (2 * ((q2 * q3) + (q0 * q1))))
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, (2 * ((q1 * q3) + (q0 * q2))))
        matrix.SetIndexValue(9, (2 * ((q2 * q3) - (q0 * q1))))
        matrix.SetIndexValue(10, (q0 * q0) - (q1 * q1) - (q2 * q2) + (q3 * q3))
        matrix.SetIndexValue(11, 0)
        ' The translation is copied as given; this method does not rotate it, so offsets are read
        ' in the frame the caller writes them in.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        Return matrix
    End Function
    ''' <summary>
    ''' Constructs the outputs.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' Every block below follows one recipe. It tests a size, builds mat1 from the part's own
        ' offset and angles, and combines it with the shared rotMat. It then shapes a profile or
        ' cylinder at the local origin, transforms it and stores it under its key. Blocks are
        ' independent, so a failed test drops only that part. Offsets are in part coordinates with
        ' height on Y and depth on Z.
        Try
            ' One geometry helper serves all cylinders. Its active matrix is reset before each
            ' part, and placement is applied afterwards by Transform.
            Dim h As SymbolGeometryHelper
            h = New SymbolGeometryHelper()

            Dim trans As Vector
            Dim rot As Vector
            Dim mat1 As New Matrix4X4
            Dim rotMat As New Matrix4X4
            trans = New Vector(0, 0, 0)
            ' 4.71238898038469 is 3π/2. With these angles rotMat
            ' maps a part coordinate (x, y, z) to (-x, z, y). Every part below is drawn with
            ' its height on local Y and its depth on local Z, and this turn puts local Y onto
            ' Z and local Z onto Y.
            rot = New Vector(4.71238898038469, Math.PI, 0)

            ' rotMat is computed once and used by every block. With these angles its elements 0–2,
            ' 4–6 and 8–10 come out as (−1, 0, 0), (0, 0, 1) and (0, 1, 0).
            rotMat = GetTransformationMatrix(trans, rot)

            ' The test covers only the sweep length. With defaults the plate is 0.1016 long,
            ' 0.054959 high and 0.00635 deep. Its offset is x = −DimPnlW/1.8 = −0.33726, y =
            ' −0.53213 + 0.1778 = −0.35433, and z = 0.003175, half its depth, so its faces lie at
            ' z = 0 and z = 0.00635.
            If DimPnlL.Value > 0 Then
                'BoltPlacement
                trans = New Vector(-DimPnlW.Value / 1.8, -DimPnlH3.Value / 2 + DimPnlH.Value, (DimPnlL.Value - DimGenC1.Value) / 2)
                rot = New Vector(0, 0, 0)
                ' Zero angles make mat1 a pure translation, so the plate keeps the orientation of
                ' its profile.
                mat1 = GetTransformationMatrix(trans, rot)
                ' Multiplying by rotMat takes the part from part coordinates into the symbol's
                ' axes; every part repeats this so all share one frame.
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                ' The five positions trace a closed rectangle in the x = 0 plane centred on the
                ' local origin, with the first corner repeated to close the loop; Y carries the
                ' height and Z the depth.
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                ' The rectangle is swept along local +X by DimPnlL with capped ends, giving a
                ' solid box whose X extent starts at the profile plane.
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlL.Value, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("BoltPlacement") = box
            End If

            ' BoltPlacement2 mirrors BoltPlacement across x = 0. Starting at DimPnlW/1.8 − DimPnlL
            ' = 0.23566 and swept 0.1016, it ends at 0.33726, matching the first plate's span from
            ' −0.33726 to −0.23566.
            If DimPnlL.Value > 0 Then
                'BoltPlacement2
                trans = New Vector(DimPnlW.Value / 1.8 - DimPnlL.Value, -DimPnlH3.Value / 2 + DimPnlH.Value, (DimPnlL.Value - DimGenC1.Value) / 2)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlL.Value, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("BoltPlacement2") = box
            End If

            ' BoltPlacement3 and BoltPlacement4 repeat the right and left plates one row higher,
            ' lifted by DimPnlH2; with defaults the row moves from y = −0.35433 to 0.36322.
            If DimPnlL.Value > 0 Then
                'BoltPlacement3
                trans = New Vector(DimPnlW.Value / 1.8 - DimPnlL.Value, -DimPnlH3.Value / 2 + DimPnlH.Value + DimPnlH2.Value, (DimPnlL.Value - DimGenC1.Value) / 2)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlL.Value, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("BoltPlacement3") = box
            End If

            ' Left plate of the upper row, combining the x offset of BoltPlacement with the y
            ' offset of BoltPlacement3.
            If DimPnlL.Value > 0 Then
                'BoltPlacement4
                trans = New Vector(-DimPnlW.Value / 1.8, -DimPnlH3.Value / 2 + DimPnlH.Value + DimPnlH2.Value, (DimPnlL.Value - DimGenC1.Value) / 2)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlL.Value, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("BoltPlacement4") = box
            End If

            ' The test DimPnlL/3·2.5 > 0 holds exactly when DimPnlL > 0. The hinge reuses the bolt
            ' plate profile but is swept 0.084667 after a quarter turn about Y. Its z offset
            ' reduces to DimPnlL + DimGenC1 + DimPnlL/3 + DimPnlL·2.5/4.5 = 0.19685 + 0.033867 +
            ' 0.056444 = 0.287161, and x = −DimPnlW/2 = −0.30353 puts it at the left edge.
            If DimPnlL.Value / 3 * 2.5 > 0 Then
                'Hinge
                trans = New Vector(-DimPnlW.Value / 2, -DimPnlH3.Value / 2 + DimPnlH.Value, DimPnlL.Value - DimGenC1.Value + (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) + DimPnlL.Value / 3 + DimPnlL.Value / 3 * 2.5 / 1.5)
                ' Angles (0, π/2, 0) give the quaternion (0.7071, 0, 0.7071, 0) and elements 0–2
                ' of (0, 0, −1), so the sweep direction, local X, is turned onto the depth axis.
                rot = New Vector(0, Math.PI / 2, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlL.Value / 3 * 2.5, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("Hinge") = box
            End If

            ' Hinge2 is Hinge lifted by DimPnlH2 to the second row; everything else is the same.
            If DimPnlL.Value / 3 * 2.5 > 0 Then
                'Hinge2
                trans = New Vector(-DimPnlW.Value / 2, -DimPnlH3.Value / 2 + DimPnlH.Value + DimPnlH2.Value, DimPnlL.Value - DimGenC1.Value + (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) + DimPnlL.Value / 3 + DimPnlL.Value / 3 * 2.5 / 1.5)
                rot = New Vector(0, Math.PI / 2, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, (DimPnlL.Value - DimGenC1.Value) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 8) / 2, -(DimPnlL.Value - DimGenC1.Value) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlL.Value / 3 * 2.5, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("Hinge2") = box
            End If

            ' Hinge3 is a cylinder of fixed radius 0.0065 and length DimH_U/8 = 0.054959, and only
            ' the length is tested. Its offset is x = −DimPnlW/2 − 0.0065 = −0.31003 (one radius
            ' beyond the left edge), y = DimPnlH3/2 + DimPnlH/1.5 = 0.650663, and z = DimPnlL2 −
            ' DimPnlH/4 − 0.013 = 0.24735, where 0.013 is twice the radius.
            If DimH_U.Value / 8 > 0 Then
                'Hinge3
                trans = New Vector(-DimPnlW.Value / 2 - 0.0065, DimPnlH3.Value / 2 + DimPnlH.Value / 1.5, DimPnlL2.Value - DimPnlH.Value / 4 - 0.013)
                ' Angles (0, 0, π/2) turn local X onto local Y, so the cylinder's built-in axis
                ' gets a quarter turn about Z before placement.
                rot = New Vector(0, 0, Math.PI / 2)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                ' The cylinder is built from the given radius and length against the occurrence's
                ' connection. The helper's active matrix was just reset, so the Transform below
                ' supplies its placement.
                Dim Cylinder As Projection3d = h.CreateCylinder(Me.OccurrenceConnection, 0.0065, DimH_U.Value / 8)
                Cylinder.Transform(transMat)
                SimplePhysical.Outputs("Hinge3") = Cylinder
            End If
            ' Hinge4 differs from Hinge3 only in height: y = DimPnlH3/2 + 1.8·DimPnlH = 0.85217.
            If DimH_U.Value / 8 > 0 Then
                'Hinge4
                trans = New Vector(-DimPnlW.Value / 2 - 0.0065, DimPnlH3.Value / 2 + DimPnlH.Value * 1.8, DimPnlL2.Value - DimPnlH.Value / 4 - 0.013)
                rot = New Vector(0, 0, Math.PI / 2)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim Cylinder As Projection3d = h.CreateCylinder(Me.OccurrenceConnection, 0.0065, DimH_U.Value / 8)
                Cylinder.Transform(transMat)
                SimplePhysical.Outputs("Hinge4") = Cylinder
            End If

            ' LowerBox is the main lower body, and its width DimPnlW − DimPnlH/2 = 0.51816 is the
            ' tested value. Its height DimPnlH3 − DimPnlH/2 = 0.97536 spans y ±0.48768, and its
            ' depth reduces to 2·DimGenC1 = 0.1905. The z offset DimPnlL − DimGenC1 + DimGenC1
            ' equals DimPnlL = 0.1016, so it spans z 0.00635 to 0.19685, starting at the bolt
            ' plates' back face.
            If DimPnlW.Value - DimPnlH.Value / 2 > 0 Then
                'LowerBox
                trans = New Vector(-(DimPnlW.Value - DimPnlH.Value / 2) / 2, 0, DimPnlL.Value - DimGenC1.Value + (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                ' (DimPnlL·2 − (DimPnlL − DimGenC1)·2) reduces to 2·DimGenC1. The same expression
                ' recurs in several z offsets below and is always 0.1905 with defaults.
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value - DimPnlH.Value / 2) / 2, -(DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                vectorPoints.Add(New Position(0, (DimPnlH3.Value - DimPnlH.Value / 2) / 2, -(DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                vectorPoints.Add(New Position(0, (DimPnlH3.Value - DimPnlH.Value / 2) / 2, (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value - DimPnlH.Value / 2) / 2, (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value - DimPnlH.Value / 2) / 2, -(DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                ' Starting the sweep at x = −width/2 centres the box on x = 0, and the other boxes
                ' and slabs whose x offset is minus half their sweep are centred the same way.
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlW.Value - DimPnlH.Value / 2, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("LowerBox") = box
            End If

            ' LowerBox2 is a full-width slab DimPnlL/3 = 0.033867 deep and DimPnlH3/1.03 = 1.03326
            ' high. It is centred at z = 0.19685 + 0.016933, so it spans z 0.19685 to 0.230717,
            ' directly behind LowerBox.
            If DimPnlW.Value > 0 Then
                'LowerBox2
                trans = New Vector(-DimPnlW.Value / 2, 0, DimPnlL.Value - DimGenC1.Value + (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) + DimPnlL.Value / 3 / 2)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value / 1.03) / 2, -(DimPnlL.Value / 3) / 2, False))
                vectorPoints.Add(New Position(0, (DimPnlH3.Value / 1.03) / 2, -(DimPnlL.Value / 3) / 2, False))
                vectorPoints.Add(New Position(0, (DimPnlH3.Value / 1.03) / 2, (DimPnlL.Value / 3) / 2, False))
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value / 1.03) / 2, (DimPnlL.Value / 3) / 2, False))
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value / 1.03) / 2, -(DimPnlL.Value / 3) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlW.Value, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("LowerBox2") = box
            End If

            ' LowerBox3 continues the stack with the same depth but the full DimPnlH3 height,
            ' spanning z 0.230717 to 0.264583.
            If DimPnlW.Value > 0 Then
                'LowerBox3
                trans = New Vector(-(DimPnlW.Value / 2), 0, DimPnlL.Value - DimGenC1.Value + (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) + DimPnlL.Value / 3 / 2 + DimPnlL.Value / 3)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value) / 2, -(DimPnlL.Value / 3) / 2, False))
                vectorPoints.Add(New Position(0, (DimPnlH3.Value) / 2, -(DimPnlL.Value / 3) / 2, False))
                vectorPoints.Add(New Position(0, (DimPnlH3.Value) / 2, (DimPnlL.Value / 3) / 2, False))
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value) / 2, (DimPnlL.Value / 3) / 2, False))
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value) / 2, -(DimPnlL.Value / 3) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlW.Value, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("LowerBox3") = box
            End If

            ' LowerBox4 is 2·DimPnlW2 = 0.3048 wide, centred by x = −DimPnlW2. Its height
            ' DimPnlH3/2 + DimPnlH/2 = 0.62103 starts at the bolt row y = −0.35433, giving a
            ' centre of −0.043815. With X = DimPnlL2 − 2·DimPnlL − 2·DimPnlL/3 = 0.033867, its
            ' depth is X/2 = 0.016933, and it runs on from z 0.264583 to 0.281517.
            If DimPnlW2.Value * 2 > 0 Then
                'LowerBox4
                trans = New Vector(-DimPnlW2.Value, -DimPnlH3.Value / 2 + DimPnlH.Value + (DimPnlH3.Value / 2 + DimPnlH.Value / 2) / 2, DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2 + DimPnlL.Value / 3 * 2 + DimPnlL.Value - DimGenC1.Value + (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 2)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                ' The long term X − X/2 is just X/2. The depth itself is not tested and is
                ' positive only while DimPnlL2 exceeds 2·DimPnlL + 2·DimPnlL/3 (0.270933 with
                ' defaults).
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value / 2 + DimPnlH.Value / 2) / 2, -(DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 2, False))
                vectorPoints.Add(New Position(0, (DimPnlH3.Value / 2 + DimPnlH.Value / 2) / 2, -(DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 2, False))
                vectorPoints.Add(New Position(0, (DimPnlH3.Value / 2 + DimPnlH.Value / 2) / 2, (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 2, False))
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value / 2 + DimPnlH.Value / 2) / 2, (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 2, False))
                vectorPoints.Add(New Position(0, -(DimPnlH3.Value / 2 + DimPnlH.Value / 2) / 2, -(DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlW2.Value * 2, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("LowerBox4") = box
            End If

            ' Tagout and Tagout2 are cylinders whose tested length is DimPnlH3/2 + DimPnlH/2 =
            ' 0.62103, and whose radius is X/4 = 0.008467, half of LowerBox4's depth. They sit at
            ' x = ±DimPnlW2/2 = ±0.0762 on the bolt row height −0.35433, at z = DimPnlL2 −
            ' (X/2)/1.2 = 0.290689.
            If DimPnlH3.Value / 2 + DimPnlH.Value / 2 > 0 Then
                'Tagout
                trans = New Vector(DimPnlW2.Value / 2, -DimPnlH3.Value / 2 + DimPnlH.Value, DimPnlL2.Value - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 1.2)
                rot = New Vector(0, 0, Math.PI / 2)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim Cylinder As Projection3d = h.CreateCylinder(Me.OccurrenceConnection, (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 2, DimPnlH3.Value / 2 + DimPnlH.Value / 2)
                Cylinder.Transform(transMat)
                SimplePhysical.Outputs("Tagout") = Cylinder
            End If

            ' Tagout2 is Tagout mirrored to x = −DimPnlW2/2.
            If DimPnlH3.Value / 2 + DimPnlH.Value / 2 > 0 Then
                'Tagout2
                trans = New Vector(-DimPnlW2.Value / 2, -DimPnlH3.Value / 2 + DimPnlH.Value, DimPnlL2.Value - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 1.2)
                rot = New Vector(0, 0, Math.PI / 2)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim Cylinder As Projection3d = h.CreateCylinder(Me.OccurrenceConnection, (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2 - (DimPnlL2.Value - DimPnlL.Value * 2 - DimPnlL.Value / 3 * 2) / 2) / 2, DimPnlH3.Value / 2 + DimPnlH.Value / 2)
                Cylinder.Transform(transMat)
                SimplePhysical.Outputs("Tagout2") = Cylinder
            End If

            ' The terminal length DimH_LU − DimPnlH3 − DimH_U + DimPnlH/2 = 0.115316 equals the
            ' gap between LowerBox's top at 0.48768 and UpperBox's bottom at 0.602996. Its y
            ' offset DimPnlH3/2 − DimPnlH/4 is that same top. When the upper box reaches down onto
            ' the lower one the gap is not positive and all three terminals are skipped.
            If DimH_LU.Value - DimPnlH3.Value - DimH_U.Value + DimPnlH.Value / 2 > 0 Then
                'Terminal
                trans = New Vector(0, DimPnlH3.Value / 2 - DimPnlH.Value / 4, DimPnlL.Value)
                rot = New Vector(0, 0, (Math.PI / 2))
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                ' The z offset DimPnlL = 0.1016 is the depth centre of LowerBox, and the
                ' terminal's diameter DimGenC1 = 0.09525 is half that box's depth.
                Dim Cylinder As Projection3d = h.CreateCylinder(Me.OccurrenceConnection, DimGenC1.Value / 2, DimH_LU.Value - DimPnlH3.Value - DimH_U.Value + DimPnlH.Value / 2)
                Cylinder.Transform(transMat)
                SimplePhysical.Outputs("Terminal") = Cylinder
            End If

            ' Terminal2 and Terminal3 sit symmetrically at x = ±(0.25908 − 0.09525) = ±0.16383,
            ' one DimGenC1 inside LowerBox's side faces.
            If DimH_LU.Value - DimPnlH3.Value - DimH_U.Value + DimPnlH.Value / 2 > 0 Then
                'Terminal2
                trans = New Vector((DimPnlW.Value - DimPnlH.Value / 2) / 2 - DimGenC1.Value, DimPnlH3.Value / 2 - DimPnlH.Value / 4, DimPnlL.Value)
                rot = New Vector(0, 0, (Math.PI / 2))
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim Cylinder As Projection3d = h.CreateCylinder(Me.OccurrenceConnection, DimGenC1.Value / 2, DimH_LU.Value - DimPnlH3.Value - DimH_U.Value + DimPnlH.Value / 2)
                Cylinder.Transform(transMat)
                SimplePhysical.Outputs("Terminal2") = Cylinder
            End If

            If DimH_LU.Value - DimPnlH3.Value - DimH_U.Value + DimPnlH.Value / 2 > 0 Then
                'Terminal3
                trans = New Vector(-((DimPnlW.Value - DimPnlH.Value / 2) / 2) + DimGenC1.Value, DimPnlH3.Value / 2 - DimPnlH.Value / 4, DimPnlL.Value)
                rot = New Vector(0, 0, (Math.PI / 2))
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim Cylinder As Projection3d = h.CreateCylinder(Me.OccurrenceConnection, DimGenC1.Value / 2, DimH_LU.Value - DimPnlH3.Value - DimH_U.Value + DimPnlH.Value / 2)
                Cylinder.Transform(transMat)
                SimplePhysical.Outputs("Terminal3") = Cylinder
            End If

            ' UpperBox matches LowerBox's width and 2·DimGenC1 depth. Its height DimH_U −
            ' DimPnlH/2 = 0.350774 is centred at y = −DimPnlH3/2 + DimH_LU − DimH_U/2 = 0.778383,
            ' so it spans 0.602996 to 0.95377. Its z centre DimPnlL2 − DimPnlH/4 − DimGenC1 −
            ' DimPnlH/4 = 0.12065 puts its back face at z = 0.2159.
            If DimPnlW.Value - DimPnlH.Value / 2 > 0 Then
                'Upperbox
                trans = New Vector(-(DimPnlW.Value - DimPnlH.Value / 2) / 2, -DimPnlH3.Value / 2 - DimH_U.Value / 2 + DimH_LU.Value, DimPnlL2.Value - DimPnlH.Value / 4 - (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2 - (DimPnlH.Value / 6) / 2 * 3)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimH_U.Value - DimPnlH.Value / 2) / 2, -(DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value - DimPnlH.Value / 2) / 2, -(DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value - DimPnlH.Value / 2) / 2, (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value - DimPnlH.Value / 2) / 2, (DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value - DimPnlH.Value / 2) / 2, -(DimPnlL.Value * 2 - (DimPnlL.Value - DimGenC1.Value) * 2) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlW.Value - DimPnlH.Value / 2, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("UpperBox") = box
            End If

            ' UpperBox2 is a full-width slab DimPnlH/6 = 0.029633 deep and DimH_U/1.03 high. It is
            ' centred at z = DimPnlL2 − DimPnlH/4 − DimPnlH/6 = 0.230717, so it spans z 0.2159 to
            ' 0.245533 against UpperBox's back face.
            If DimPnlW.Value > 0 Then
                'UpperBox2
                trans = New Vector(-DimPnlW.Value / 2, -DimPnlH3.Value / 2 - DimH_U.Value / 2 + DimH_LU.Value, DimPnlL2.Value - DimPnlH.Value / 4 - DimPnlH.Value / 6)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 1.03) / 2, -(DimPnlH.Value / 6) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 1.03) / 2, -(DimPnlH.Value / 6) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value / 1.03) / 2, (DimPnlH.Value / 6) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 1.03) / 2, (DimPnlH.Value / 6) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value / 1.03) / 2, -(DimPnlH.Value / 6) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlW.Value, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("UpperBox2") = box
            End If

            ' UpperBox3 repeats the slab at the full DimH_U height one slab further back, centred
            ' at DimPnlL2 − DimPnlH/4 = 0.26035 and spanning z 0.245533 to 0.275167.
            If DimPnlW.Value > 0 Then
                'UpperBox3
                trans = New Vector(-DimPnlW.Value / 2, -DimH_U.Value / 2 - DimPnlH3.Value / 2 + DimH_LU.Value, DimPnlL2.Value - DimPnlH.Value / 4)
                rot = New Vector(0, 0, 0)
                mat1 = GetTransformationMatrix(trans, rot)
                Dim transMat As Matrix4X4 = rotMat * mat1
                h.SetActiveMatrix(New Matrix4X4)
                Dim vectorPoints As New Collection(Of Position)
                vectorPoints.Add(New Position(0, -(DimH_U.Value) / 2, -(DimPnlH.Value / 6) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value) / 2, -(DimPnlH.Value / 6) / 2, False))
                vectorPoints.Add(New Position(0, (DimH_U.Value) / 2, (DimPnlH.Value / 6) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value) / 2, (DimPnlH.Value / 6) / 2, False))
                vectorPoints.Add(New Position(0, -(DimH_U.Value) / 2, -(DimPnlH.Value / 6) / 2, False))
                Dim box As Projection3d = New Projection3d(New LineString3d(vectorPoints), New Vector(1, 0, 0), DimPnlW.Value, True)
                box.Transform(transMat)
                SimplePhysical.Outputs("UpperBox3") = box
            End If
            'Comment
            trans = New Vector(0, 0, 0)
            rot = New Vector(4.71238898038469, Math.PI, 0)

            rotMat = GetTransformationMatrix(trans, rot)
            'Comment
            trans = New Vector(0, 0, 0)
            rot = New Vector(4.71238898038469, Math.PI, 0)

            rotMat = GetTransformationMatrix(trans, rot)
            'Brace
            trans = New Vector(0, 0, 0)
            rot = New Vector(4.71238898038469, Math.PI, 0)

            rotMat = GetTransformationMatrix(trans, rot)
            'VertBar(1)
            trans = New Vector(0, 0, 0)
            rot = New Vector(4.71238898038469, Math.PI, 0)

            rotMat = GetTransformationMatrix(trans, rot)
            'VertBar(2)
            trans = New Vector(0, 0, 0)
            rot = New Vector(4.71238898038469, Math.PI, 0)

            rotMat = GetTransformationMatrix(trans, rot)
            'VertBar(3)
            trans = New Vector(0, 0, 0)
            rot = New Vector(4.71238898038469, Math.PI, 0)

            rotMat = GetTransformationMatrix(trans, rot)
        Catch ex As Exception
            ' A bare Throw rethrows the same exception with its original stack trace, so any
            ' failure in building a part reaches the caller unchanged.
            Throw
        End Try
    End Sub

#Region "Evaluate"
    ''' <summary>
    ''' Evaluates the recomputes and recreates physical outputs to preserve user modifications' intigrity
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        ' _equipment is set first because every Create and Evaluate port method reads its Part and
        ' Matrix. Each output is then handled by one rule: a user-deleted output is left alone and
        ' a missing one is created. An existing one is re-placed unless the user controls its
        ' behaviour, and its independent deletion follows that control flag. Weight and CG
        ' evaluation runs last.
        Try
            ' Evaluate occurrence
            _equipment = CType(Occurrence, Equipment)

            ' A user deletion skips the whole block, so a deleted output is neither recreated nor
            ' re-placed.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If (DatumPoint1.Output Is Nothing) _
                    Then
                    ' Each Create method also runs the matching Evaluate method, so a new output
                    ' gets the same placement as a re-evaluated one.
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    ' An output under user control keeps what the user set; only outputs still
                    ' driven by the symbol are recomputed from the current inputs.
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If


            ' Cable ports repeat the datum point's pattern exactly, in the output-index order 1,
            ' 10 to 13, then 2 to 9, not in port-number order.
            If Not CablePort1.HasBeenDeletedByUser Then
                If (CablePort1.Output Is Nothing) _
                    Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If


            If Not CablePort10.HasBeenDeletedByUser Then
                If (CablePort10.Output Is Nothing) _
                    Then
                    CablePort10.Output = CreateCablePort10()
                Else
                    If Not IsBehaviorControlledByUser(CablePort10.Output) Then
                        EvaluateCablePort10(CablePort10.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort10.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort10.Output)
            End If


            If Not CablePort11.HasBeenDeletedByUser Then
                If (CablePort11.Output Is Nothing) _
                    Then
                    CablePort11.Output = CreateCablePort11()
                Else
                    If Not IsBehaviorControlledByUser(CablePort11.Output) Then
                        EvaluateCablePort11(CablePort11.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort11.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort11.Output)
            End If


            If Not CablePort12.HasBeenDeletedByUser Then
                If (CablePort12.Output Is Nothing) _
                    Then
                    CablePort12.Output = CreateCablePort12()
                Else
                    If Not IsBehaviorControlledByUser(CablePort12.Output) Then
                        EvaluateCablePort12(CablePort12.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort12.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort12.Output)
            End If


            If Not CablePort13.HasBeenDeletedByUser Then
                If (CablePort13.Output Is Nothing) _
                    Then
                    CablePort13.Output = CreateCablePort13()
                Else
                    If Not IsBehaviorControlledByUser(CablePort13.Output) Then
                        EvaluateCablePort13(CablePort13.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort13.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort13.Output)
            End If


            If Not CablePort2.HasBeenDeletedByUser Then
                If (CablePort2.Output Is Nothing) _
                    Then
                    CablePort2.Output = CreateCablePort2()
                Else
                    If Not IsBehaviorControlledByUser(CablePort2.Output) Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If


            If Not CablePort3.HasBeenDeletedByUser Then
                If (CablePort3.Output Is Nothing) _
                    Then
                    CablePort3.Output = CreateCablePort3()
                Else
                    If Not IsBehaviorControlledByUser(CablePort3.Output) Then
                        EvaluateCablePort3(CablePort3.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If


            If Not CablePort4.HasBeenDeletedByUser Then
                If (CablePort4.Output Is Nothing) _
                    Then
                    CablePort4.Output = CreateCablePort4()
                Else
                    If Not IsBehaviorControlledByUser(CablePort4.Output) Then
                        EvaluateCablePort4(CablePort4.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort4.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort4.Output)
            End If


            If Not CablePort5.HasBeenDeletedByUser Then
                If (CablePort5.Output Is Nothing) _
                    Then
                    CablePort5.Output = CreateCablePort5()
                Else
                    If Not IsBehaviorControlledByUser(CablePort5.Output) Then
                        EvaluateCablePort5(CablePort5.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort5.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort5.Output)
            End If


            If Not CablePort6.HasBeenDeletedByUser Then
                If (CablePort6.Output Is Nothing) _
                    Then
                    CablePort6.Output = CreateCablePort6()
                Else
                    If Not IsBehaviorControlledByUser(CablePort6.Output) Then
                        EvaluateCablePort6(CablePort6.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort6.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort6.Output)
            End If


            If Not CablePort7.HasBeenDeletedByUser Then
                If (CablePort7.Output Is Nothing) _
                    Then
                    CablePort7.Output = CreateCablePort7()
                Else
                    If Not IsBehaviorControlledByUser(CablePort7.Output) Then
                        EvaluateCablePort7(CablePort7.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort7.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort7.Output)
            End If


            If Not CablePort8.HasBeenDeletedByUser Then
                If (CablePort8.Output Is Nothing) _
                    Then
                    CablePort8.Output = CreateCablePort8()
                Else
                    If Not IsBehaviorControlledByUser(CablePort8.Output) Then
                        EvaluateCablePort8(CablePort8.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort8.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort8.Output)
            End If


            If Not CablePort9.HasBeenDeletedByUser Then
                If (CablePort9.Output Is Nothing) _
                    Then
                    CablePort9.Output = CreateCablePort9()
                Else
                    If Not IsBehaviorControlledByUser(CablePort9.Output) Then
                        EvaluateCablePort9(CablePort9.Output)
                    End If
                End If
                ' Identifies the ownership of Output. 
                CablePort9.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort9.Output)
            End If

            ' EvaluateWeightCG is called last with the occurrence; its body in this class is
            ' empty, so no weight or centre of gravity is set here.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Ports"
    ''' <summary>
    ''' Creates cable port 1 on the equipment, passing the part number and port index 1 to the
    ''' constructor, then hands placement to EvaluateCablePort1. The other CreateCablePort functions
    ''' differ only in the index and the output field they read.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort1.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort1(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' All thirteen Evaluate methods share this shape: planar placement, an offset vector, a
    ''' quarter turn or none, and a product with the equipment matrix whose origin and X axis become
    ''' the port's location and normal.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' Cable port P1

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        ' Ports use the equipment matrix directly, without rotMat, so the height the body carries
        ' on part Y appears here on Z. That height is −DimPnlH3/2 + DimH_LU − DimPnlH/4 = 0.95377,
        ' the top of UpperBox; X is 0 and Y is DimGenA1 = 0.124968.
        trans = New Vector(0, DimGenA1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        ' With angles (0, π/2, 0), mat1's X axis comes out as (0, 0, −1). The normal is the X axis
        ' of its product with the equipment matrix, so for an unrotated equipment it points along
        ' −Z.
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        ' The product with the equipment matrix carries the offset and turn into model space, so
        ' the port moves and turns with the equipment.
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort10() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 10, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort10.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort10(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 10 sits at x = −DimGenG1 = −0.090678 and y = DimGenA1 + DimGenB1 − DimGenD1 = 0.094488,
    ''' with the same 0.95377 height and turn as port 1.
    ''' </summary>
    Private Sub EvaluateCablePort10(ByVal businessObject As BusinessObject)
        ' Cable port P10

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(-DimGenG1.Value, DimGenA1.Value + DimGenB1.Value - DimGenD1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort11() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 11, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort11.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort11(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 11 mirrors port 10 to x = +0.090678.
    ''' </summary>
    Private Sub EvaluateCablePort11(ByVal businessObject As BusinessObject)
        ' Cable port P11

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(+DimGenG1.Value, DimGenA1.Value + DimGenB1.Value - DimGenD1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort12() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 12, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort12.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort12(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 12 sits at x = −DimGenE1 = −0.2032 on port 1's row y = 0.124968.
    ''' </summary>
    Private Sub EvaluateCablePort12(ByVal businessObject As BusinessObject)
        ' Cable port P12

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(-DimGenE1.Value, DimGenA1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort13() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 13, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort13.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort13(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 13 is the only port at the bottom: z = −(DimPnlH3 − DimPnlH/2)/2 = −0.48768 is
    ''' LowerBox's bottom face. It sits at x = DimPnlW2 = 0.1524 and y = DimPnlL = 0.1016,
    ''' LowerBox's depth centre, and it keeps the same quarter turn as the top ports.
    ''' </summary>
    Private Sub EvaluateCablePort13(ByVal businessObject As BusinessObject)
        ' Cable port P13

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(DimPnlW2.Value, DimPnlL.Value, -(DimPnlH3.Value - DimPnlH.Value / 2) / 2)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort2() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort2.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort2(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Ports 2 and 3 use zero angles, so mat1 is a pure translation and the normal is the
    ''' equipment's own X axis. Port 2 sits at x = (DimPnlW − DimPnlH/2)/2 = 0.25908, LowerBox's
    ''' half width, y = DimGenC1 + DimGenD1 = 0.172974, and z = −DimPnlH3/2 + DimPnlH + DimPnlH2 +
    ''' DimH_LU2 = 0.856234.
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        ' Cable port P2

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector((DimPnlW.Value - DimPnlH.Value / 2) / 2, DimGenC1.Value + DimGenD1.Value, -DimPnlH3.Value / 2 + DimPnlH.Value + DimPnlH2.Value + DimH_LU2.Value)
        rot = New Vector(0, 0, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort3() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort3.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort3(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 3 is port 2 moved to y = DimGenC1 = 0.09525.
    ''' </summary>
    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        ' Cable port P3

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector((DimPnlW.Value - DimPnlH.Value / 2) / 2, DimGenC1.Value, -DimPnlH3.Value / 2 + DimPnlH.Value + DimPnlH2.Value + DimH_LU2.Value)
        rot = New Vector(0, 0, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort4() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort4.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort4(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Ports 4 to 11 form a grid at port 1's height, with columns ±DimGenG1 and ±DimGenF1 and rows
    ''' y = A1 + B1 = 0.172212 and y = A1 + B1 − D1 = 0.094488. Port 4 is at x = +0.090678 on the
    ''' first of those rows.
    ''' </summary>
    Private Sub EvaluateCablePort4(ByVal businessObject As BusinessObject)
        ' Cable port P4

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(DimGenG1.Value, DimGenA1.Value + DimGenB1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort5() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort5.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort5(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 5 mirrors port 4 to x = −0.090678.
    ''' </summary>
    Private Sub EvaluateCablePort5(ByVal businessObject As BusinessObject)
        ' Cable port P5

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(-DimGenG1.Value, DimGenA1.Value + DimGenB1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort6() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort6.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort6(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 6 takes the outer column x = −DimGenF1 = −0.168402 on the 0.172212 row.
    ''' </summary>
    Private Sub EvaluateCablePort6(ByVal businessObject As BusinessObject)
        ' Cable port P6

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(-DimGenF1.Value, DimGenA1.Value + DimGenB1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort7() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 7, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort7.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort7(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 7 mirrors port 6 to x = +0.168402.
    ''' </summary>
    Private Sub EvaluateCablePort7(ByVal businessObject As BusinessObject)
        ' Cable port P7

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(+DimGenF1.Value, DimGenA1.Value + DimGenB1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort8() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 8, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort8.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort8(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 8 takes the outer column x = +0.168402 on the inner row y = 0.094488, the row shared
    ''' with ports 10 and 11.
    ''' </summary>
    Private Sub EvaluateCablePort8(ByVal businessObject As BusinessObject)
        ' Cable port P8

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(+DimGenF1.Value, DimGenA1.Value + DimGenB1.Value - DimGenD1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub

    Private Function CreateCablePort9() As BusinessObject
        Dim Port As CablePort
        Port = New CablePort(_equipment.Part.PartNumber, 9, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort9.[Output]

        Dim portBusinessObject As BusinessObject = Port
        EvaluateCablePort9(portBusinessObject)

        Return portBusinessObject
    End Function

    ''' <summary>
    ''' Port 9 mirrors port 8 to x = −0.168402, filling the last grid position.
    ''' </summary>
    Private Sub EvaluateCablePort9(ByVal businessObject As BusinessObject)
        ' Cable port P9

        Dim Port As CablePort = DirectCast(businessObject, CablePort)

        Port.PortConstraint.PortPlacementType = PortPlacementType.PlanarLocation

        Dim trans As Vector
        Dim rot As Vector
        Dim mat1 As New Matrix4X4
        trans = New Vector(-DimGenF1.Value, DimGenA1.Value + DimGenB1.Value - DimGenD1.Value, -DimPnlH3.Value / 2 + DimH_LU.Value - DimPnlH.Value / 4)
        rot = New Vector(0, Math.PI / 2, 0)
        mat1 = GetTransformationMatrix(trans, rot)
        Dim transMat As Matrix4X4 = _equipment.Matrix * mat1
        Port.Location = transMat.Origin
        Port.NormalVector = transMat.XAxis
    End Sub
#End Region

#Region "ReferenceGeometry"

#Region "DatumPoint1"

    ''' <summary>
    ''' Creates the datum point as a generic shape in the Leads aspect at the local origin with
    ''' natural axis orientation, then runs EvaluateDatumPoint1 so creation and re-evaluation share
    ''' one placement rule.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim shapePosition As Position
        shapePosition = New Position(0, 0, 0)

        Dim genericShape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Leads, AxisDirection.NATURAL_AXIS, shapePosition, False)

        ' Creates geometry for output 
        Dim businessObject As BusinessObject = genericShape
        EvaluateDatumPoint1(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Sets the datum shape back to position (0, 0, 0) relative to its parent on each evaluation.
    ''' EvaluateAssembly skips this call once the user controls the point.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        Dim datumShape As GenericShape
        ' CType throws an InvalidCastException if the stored output is not a GenericShape.
        datumShape = CType(businessObject, GenericShape)

        Dim shapePosition As Position
        shapePosition = New Position(0, 0, 0)

        SetChildPositonRelativeToParent(datumShape, shapePosition)
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Wraps Math.Atan; the result is in radians, between −π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function
    ''' <summary>
    ''' Implements ICustomWeightCG with an empty body, so the call at the end of EvaluateAssembly
    ''' leaves weight and centre of gravity untouched here.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub



#Region "Port"

    ''' <summary>
    ''' A holder that copies one PipePortDef's catalog values into public fields; its only logic is
    ''' in the constructor.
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
        ''' Copies each value straight across, except two fields that depend on the termination
        ''' class and the NPD, which is split into its size and its units.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are filled only when TerminationClass equals 5,
            ' from the flange projection/socket offset and seating depth. For every other class
            ' both are zero, while the combined fields are always copied.
            If (pipePortDef.TerminationClass = 5) Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            ' CInt converts the flow direction to an integer before it is stored in the Long
            ' field.
            Me.FlowDirection = CInt(pipePortDef.FlowDirection)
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
#End Region


End Class
