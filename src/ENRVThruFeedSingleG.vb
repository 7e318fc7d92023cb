' Generates the 3D symbol of a catalog equipment item from nine dimension inputs, and places its
' datum point and two cable ports. ConstructOutputs builds each physical shape at the origin,
' either as a closed outline in the YZ plane swept along +X or as a cylinder, and then moves it
' with a matrix from GetTransformationMatrix. Four parts also pass through a shared tilted frame,
' so they move as one group. EvaluateAssembly runs separately. It first stores the occurrence in
' _equipment, because the port routines read its part number and matrix, and then creates or
' re-places DatumPoint1, CablePort1 and CablePort2 in that order. The port Z offsets equal half
' the Hub length, so changing one formula without the other breaks that match.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle


''' <summary>
''' Each physical shape in ConstructOutputs is set only when its size test is positive, so the set
''' of shapes varies with the inputs. A failed test leaves that output unset and raises no error.
''' </summary>
<CacheOption(CacheOptionType.All)>
<VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class ENRVThruFeedSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    'References
    Dim _equipment As Equipment

    'Inputs
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Index 1 is taken by the catalog part, so the dimensions use indexes 2 to 10. The last
    ''' argument is the default value, and these defaults are the numbers used in the worked
    ''' examples in this class.
    ''' </summary>
    <InputDouble(2, "DimENR_BD", "Bolt Diameter", 0.00873125)>
    Public DimENR_BD As InputDouble
    <InputDouble(3, "DimENR_CBW", "Bolt to Center Horizontal Distance", 0.0333375)>
    Public DimENR_CBW As InputDouble
    <InputDouble(4, "DimENR_H", "Enclosure Height", 0.12938125)>
    Public DimENR_H As InputDouble
    <InputDouble(5, "DimENR_CBV", "Bolt to Center Vertical Distance", 0.0746125)>
    Public DimENR_CBV As InputDouble
    ''' <summary>
    ''' HB is used together with H. The value (HB − H) * 1.04 sets the BoltPlacement height, the Hub
    ''' length and both port offsets; with the defaults it is 0.01984375 * 1.04 = 0.0206375.
    ''' </summary>
    <InputDouble(6, "DimENR_HB", "Bolt Vertical Distance", 0.149225)>
    Public DimENR_HB As InputDouble
    <InputDouble(7, "DimENR_HU", "Hub Size", 0.0127)>
    Public DimENR_HU As InputDouble
    <InputDouble(8, "DimENR_L", "Enclosure Length", 0.2032)>
    Public DimENR_L As InputDouble
    ''' <summary>
    ''' TH is used only to place BoltPlacement and BoltPlacement2 in Z. The Hub length is computed
    ''' from HB and H instead, and with the defaults that length, 0.17065625, equals the TH default.
    ''' </summary>
    <InputDouble(9, "DimENR_TH", "Total Height", 0.17065625)>
    Public DimENR_TH As InputDouble
    ''' <summary>
    ''' A sets the X depth of nearly every swept part and the X spacing of Bolt3 to Bolt6. Most
    ''' shapes are skipped when A is zero or negative.
    ''' </summary>
    <InputDouble(10, "DimENR_A", "A", 0.0889)>
    Public DimENR_A As InputDouble

    'Outputs
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Auto)>
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' The port outputs are not built in ConstructOutputs. EvaluateAssembly creates and re-places
    ''' them, using the same H, HB and HU formulas as the Hub.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Input)>
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Input)>
    Public CablePort2 As AssemblyOutput

    'Aspects
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition


    'Builds the transformation matrix from a translation and Euler angles
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)

        ' Halves each Euler angle to build a unit quaternion. The Y component becomes alpha, Z
        ' becomes beta and X becomes gamma, so the components are not taken in X, Y, Z order. The
        ' function has no As clause, so it returns Object and callers convert the result back to
        ' Matrix4X4.
        Dim alpha As Double = eulerAngles.Y / 2
        Dim beta As Double = eulerAngles.Z / 2
        Dim gamma As Double = eulerAngles.X / 2

        Dim sinAlpha As Double = Math.Sin(alpha)
        Dim cosAlpha As Double = Math.Cos(alpha)
        Dim sinBeta As Double = Math.Sin(beta)
        Dim cosBeta As Double = Math.Cos(beta)
        Dim sinGamma As Double = Math.Sin(gamma)
        Dim cosGamma As Double = Math.Cos(gamma)

        ' ww is the scalar part of the quaternion and y, z and zz are its vector part, as used by
        ' the matrix formulas below. Zero angles give ww = 1 and y = z = zz = 0, so the 3x3 block
        ' becomes the identity.
        Dim w As Double = cosAlpha * cosBeta
        Dim x As Double = sinAlpha * sinBeta
        Dim y As Double = sinGamma * w - cosGamma * x
        Dim z As Double = cosGamma * sinAlpha * cosBeta + sinGamma * cosAlpha * sinBeta
        Dim zz As Double = cosGamma * cosAlpha * sinBeta - sinGamma * sinAlpha * cosBeta
        Dim ww As Double = cosGamma * w + sinGamma * x

        Dim rotationMatrix As Matrix4X4 = New Matrix4X4

        ' Indices 0 to 2, 4 to 6 and 8 to 10 hold the rotation as three axis rows. For rotation
        ' (0, 0, π/2), beta = π/4, so ww = zz = 0.7071 and y = z = 0. Indices 0 to 2 then become
        ' (0, 1, 0) and 4 to 6 become (−1, 0, 0), which is a quarter turn about Z, and index 10
        ' stays 1.
        rotationMatrix.SetIndexValue(0, ww * ww + y * y - z * z - zz * zz)
        rotationMatrix.SetIndexValue(1, 2 * y * z + 2 * ww * zz)
        rotationMatrix.SetIndexValue(2, 2 * y * zz - 2 * ww * z)
        rotationMatrix.SetIndexValue(3, 0)

        rotationMatrix.SetIndexValue(4, 2 * y * z - 2 * ww * zz)
        rotationMatrix.SetIndexValue(5, ww * ww - y * y + z * z - zz * zz)
        rotationMatrix.SetIndexValue(6, 2 * z * zz + 2 * ww * y)
        rotationMatrix.SetIndexValue(7, 0)

        ' For rotation (0, π/2, 0), alpha = π/4 gives ww = z = 0.7071 and y = zz = 0. Indices 0 to
        ' 2 then become (0, 0, −1) and 8 to 10 become (1, 0, 0), so local X is turned onto −Z. The
        ' Hub and both ports use this rotation.
        rotationMatrix.SetIndexValue(8, 2 * y * zz + 2 * ww * z)
        rotationMatrix.SetIndexValue(9, 2 * z * zz - 2 * ww * y)
        rotationMatrix.SetIndexValue(10, ww * ww - y * y - z * z + zz * zz)
        rotationMatrix.SetIndexValue(11, 0)

        ' The translation goes in the last row, indices 12 to 14, with index 15 set to 1. It is
        ' not rotated, so callers give it directly in the parent frame.
        rotationMatrix.SetIndexValue(12, translation.X)
        rotationMatrix.SetIndexValue(13, translation.Y)
        rotationMatrix.SetIndexValue(14, translation.Z)
        rotationMatrix.SetIndexValue(15, 1)

        Return rotationMatrix

    End Function

    ''' <summary>
    ''' Every block follows the same steps: build a placement matrix, reset the helper's active
    ''' matrix, create the shape centred on the local origin, move it with Transform, and store it
    ''' under its own output name in the SimplePhysical aspect.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()


        Try
            'Initialize Geometry Helper
            Dim geometryFactory As New SymbolGeometryHelper

            ' transformationMatrix is reused by every block. transformationMatrix2 holds the
            ' shared tilted frame; it is filled just before the Cap block and must be ready before
            ' any block that multiplies by it.
            Dim transformationMatrix = New Matrix4X4()
            Dim transformationMatrix2 = New Matrix4X4()

            ' Body is a box L/2.5 long in Y and H tall in Z, swept A along +X. The X offset −A/2
            ' centres it on X = 0, and the Y offset −L/5 puts its +Y face at Y = 0. With the
            ' defaults it spans Y from −0.08128 to 0.
            If DimENR_A.Value > 0 Then

                Dim translation1 As New Vector(-DimENR_A.Value / 2, -(DimENR_L.Value / 2.5) / 2, 0)
                Dim rotation1 As New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(translation1, rotation1)

                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim posLStr As Collection(Of Position) = New Collection(Of Position)()
                ' Five points, with the last equal to the first, close the rectangle. The outline
                ' lies in the YZ plane at X = 0, so the sweep along +X gives the part its depth.
                posLStr.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 2.5 / 2, -DimENR_H.Value / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 2.5 / 2, DimENR_H.Value / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, DimENR_H.Value / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2, False))

                ' Projection3d sweeps the outline along (1, 0, 0) by A. The shape is built at the
                ' origin and only moved afterwards, so the outline coordinates can stay symmetric
                ' about zero.
                Dim projectedLinestring As Geometry3d = New Projection3d(New LineString3d(posLStr), New Vector(1, 0, 0), DimENR_A.Value, True)
                projectedLinestring.Transform(transformationMatrix)

                SimplePhysical.Outputs("Body") = projectedLinestring

            End If
            ' Body2 has the same height and depth as Body but is only L/24 thick in Y. Its Y
            ' offset −L/48 − L/2.5 makes it span from −L/2.5 − L/24 to −L/2.5, so it sits against
            ' Body's −Y face. With the defaults that is −0.0897467 to −0.08128.
            If DimENR_A.Value > 0 Then

                Dim translation1 As New Vector(-DimENR_A.Value / 2, -(DimENR_L.Value / 24) / 2 - DimENR_L.Value / 2.5, 0)
                Dim rotation1 As New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(translation1, rotation1)

                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim posLStr As Collection(Of Position) = New Collection(Of Position)()
                posLStr.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -DimENR_H.Value / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 24 / 2, -DimENR_H.Value / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 24 / 2, DimENR_H.Value / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 24) / 2, DimENR_H.Value / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -DimENR_H.Value / 2, False))

                Dim projectedLinestring As Geometry3d = New Projection3d(New LineString3d(posLStr), New Vector(1, 0, 0), DimENR_A.Value, True)
                projectedLinestring.Transform(transformationMatrix)

                SimplePhysical.Outputs("Body2") = projectedLinestring

            End If
            ' Bolt and Bolt2 are cylinders of radius BD/2 and length L/20, each given a quarter
            ' turn about Z. The test L/20 > 0 is the same as L > 0; when it fails, neither bolt is
            ' made.
            If DimENR_L.Value / 20 > 0 Then

                ' Bolt sits at X = −CBW and Z = HB − CBV; Bolt2 sits at X = +CBW and Z = −CBV.
                ' With the defaults HB − CBV = 0.149225 − 0.0746125 = 0.0746125, so the pair is
                ' symmetric about Z = 0 only because HB is twice CBV.
                Dim translation2 As New Vector(-DimENR_CBW.Value, -DimENR_L.Value / 20, -DimENR_CBV.Value + DimENR_HB.Value)

                Dim rotation2 As New Vector(0, 0, 1.5707963267948966)

                transformationMatrix = GetTransformationMatrix(translation2, rotation2)
                ' The cylinder is made by the helper, so its active matrix is reset first. The
                ' final position comes only from Transform with transformationMatrix.
                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim myProjection = geometryFactory.CreateCylinder(
                            OccurrenceConnection,
                            DimENR_BD.Value / 2,
                            DimENR_L.Value / 20)

                myProjection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Bolt") = myProjection

            End If
            If DimENR_L.Value / 20 > 0 Then

                Dim translation2 As New Vector(DimENR_CBW.Value, -DimENR_L.Value / 20, -DimENR_CBV.Value)

                Dim rotation2 As New Vector(0, 0, 1.5707963267948966)

                transformationMatrix = GetTransformationMatrix(translation2, rotation2)
                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim myProjection = geometryFactory.CreateCylinder(
                            OccurrenceConnection,
                            DimENR_BD.Value / 2,
                            DimENR_L.Value / 20)

                myProjection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Bolt2") = myProjection

            End If
            ' Bolt3 to Bolt6 are four short cylinders of radius 0.6 * BD and length BD/1.5, placed
            ' at the corners X = ±A/2.4, Z = ±H/2.3. This one is X = +A/2.4, Z = +H/2.3. Only BD
            ' is tested, so with A = 0 the four collapse in pairs onto X = 0.
            If DimENR_BD.Value / 1.5 > 0 Then

                ' The Y offset is Body2's −Y face minus one cylinder length, BD/1.5. With the
                ' defaults that is −0.0897467 − 0.0058208 = −0.0955675.
                Dim translation2 As New Vector(DimENR_A.Value / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, DimENR_H.Value / 2.3)

                Dim rotation2 As New Vector(0, 0, 1.5707963267948966)

                transformationMatrix = GetTransformationMatrix(translation2, rotation2)
                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim myProjection = geometryFactory.CreateCylinder(
                            OccurrenceConnection,
                            DimENR_BD.Value * 1.2 / 2,
                            DimENR_BD.Value / 1.5)

                myProjection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Bolt3") = myProjection

            End If
            ' Same as Bolt3, but with Z = −H/2.3.
            If DimENR_BD.Value / 1.5 > 0 Then

                Dim translation2 As New Vector(DimENR_A.Value / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, -DimENR_H.Value / 2.3)

                Dim rotation2 As New Vector(0, 0, 1.5707963267948966)

                transformationMatrix = GetTransformationMatrix(translation2, rotation2)
                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim myProjection = geometryFactory.CreateCylinder(
                            OccurrenceConnection,
                            DimENR_BD.Value * 1.2 / 2,
                            DimENR_BD.Value / 1.5)

                myProjection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Bolt4") = myProjection

            End If
            ' Same as Bolt3, but with X = −A/2.4 and Z = −H/2.3.
            If DimENR_BD.Value / 1.5 > 0 Then

                Dim translation2 As New Vector(-DimENR_A.Value / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, -DimENR_H.Value / 2.3)

                Dim rotation2 As New Vector(0, 0, 1.5707963267948966)

                transformationMatrix = GetTransformationMatrix(translation2, rotation2)
                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim myProjection = geometryFactory.CreateCylinder(
                            OccurrenceConnection,
                            DimENR_BD.Value * 1.2 / 2,
                            DimENR_BD.Value / 1.5)

                myProjection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Bolt5") = myProjection

            End If
            ' Same as Bolt3, but with X = −A/2.4; together with the other three this fills all
            ' four sign combinations.
            If DimENR_BD.Value / 1.5 > 0 Then

                Dim translation2 As New Vector(-DimENR_A.Value / 2.4, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_BD.Value / 1.5, DimENR_H.Value / 2.3)

                Dim rotation2 As New Vector(0, 0, 1.5707963267948966)

                transformationMatrix = GetTransformationMatrix(translation2, rotation2)
                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim myProjection = geometryFactory.CreateCylinder(
                            OccurrenceConnection,
                            DimENR_BD.Value * 1.2 / 2,
                            DimENR_BD.Value / 1.5)

                myProjection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Bolt6") = myProjection

            End If
            ' BoltPlacement is a plate L/24 thick in Y and (HB − H) * 1.04 tall in Z, swept A/2
            ' along +X from X = 0, so it covers the +X half. Its Z centre is half that height
            ' minus TH/2; with the defaults 0.01031875 − 0.085328125 = −0.075009375. The gate
            ' tests only A, not HB − H.
            If DimENR_A.Value / 2 > 0 Then

                Dim translation1 As New Vector(0, -(DimENR_L.Value / 24) / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2 - DimENR_TH.Value / 2)
                Dim rotation1 As New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(translation1, rotation1)

                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim posLStr As Collection(Of Position) = New Collection(Of Position)()
                posLStr.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 24 / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 24 / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 24) / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2, False))

                Dim projectedLinestring As Geometry3d = New Projection3d(New LineString3d(posLStr), New Vector(1, 0, 0), DimENR_A.Value / 2, True)
                projectedLinestring.Transform(transformationMatrix)

                SimplePhysical.Outputs("BoltPlacement") = projectedLinestring

            End If
            ' BoltPlacement2 mirrors BoltPlacement. It starts at X = −A/2, so it covers the −X
            ' half, and its Z centre is TH/2 minus half the plate height, +0.075009375 with the
            ' defaults.
            If DimENR_A.Value / 2 > 0 Then

                Dim translation1 As New Vector(-DimENR_A.Value / 2, -(DimENR_L.Value / 24) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2 + DimENR_TH.Value / 2)
                Dim rotation1 As New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(translation1, rotation1)

                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim posLStr As Collection(Of Position) = New Collection(Of Position)()
                posLStr.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 24 / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 24 / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 24) / 2, (DimENR_HB.Value - DimENR_H.Value) * 1.04 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 24) / 2, -((DimENR_HB.Value - DimENR_H.Value) * 1.04) / 2, False))

                Dim projectedLinestring As Geometry3d = New Projection3d(New LineString3d(posLStr), New Vector(1, 0, 0), DimENR_A.Value / 2, True)
                projectedLinestring.Transform(transformationMatrix)

                SimplePhysical.Outputs("BoltPlacement2") = projectedLinestring

            End If
            ' The Hub is a cylinder of radius HU/2 whose length is twice the plate height plus H.
            ' With the defaults that is 0.0206375 * 2 + 0.12938125 = 0.17065625. The test fails
            ' when HB is far enough below H to make this length zero or negative.
            If (DimENR_HB.Value - DimENR_H.Value) * 1.04 * 2 + DimENR_H.Value > 0 Then

                ' The Z offset is half the Hub length, and the (0, π/2, 0) rotation is the same
                ' one the ports use. The Y offset −HU/2 equals the ports' Y offset.
                Dim translation2 As New Vector(0, -DimENR_HU.Value / 2, ((DimENR_HB.Value - DimENR_H.Value) * 1.04 * 2 + DimENR_H.Value) / 2)

                Dim rotation2 As New Vector(0, 1.5707963267948966, 0)

                transformationMatrix = GetTransformationMatrix(translation2, rotation2)
                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim myProjection = geometryFactory.CreateCylinder(
                            OccurrenceConnection,
                            DimENR_HU.Value / 2,
                            (DimENR_HB.Value - DimENR_H.Value) * 1.04 * 2 + DimENR_H.Value)

                myProjection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Hub") = myProjection

            End If
            ' Support is a box L/6.5 in Y by H/1.5 in Z, swept A/1.5 and centred on X = 0. Its Y
            ' centre is Body2's −Y face minus L/13, so its +Y face meets that face. Its Z centre
            ' is raised by H/16.
            If DimENR_A.Value / 1.5 > 0 Then

                Dim translation1 As New Vector(-(DimENR_A.Value / 1.5) / 2, -DimENR_L.Value / 2.5 - DimENR_L.Value / 24 - DimENR_L.Value / 6.5 / 2, DimENR_H.Value / 2 / 8)
                Dim rotation1 As New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(translation1, rotation1)

                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim posLStr As Collection(Of Position) = New Collection(Of Position)()
                posLStr.Add(New Position(0, -(DimENR_L.Value / 6.5) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 6.5 / 2, -(DimENR_H.Value / 1.5) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 6.5 / 2, DimENR_H.Value / 1.5 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 6.5) / 2, DimENR_H.Value / 1.5 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 6.5) / 2, -(DimENR_H.Value / 1.5) / 2, False))

                Dim projectedLinestring As Geometry3d = New Projection3d(New LineString3d(posLStr), New Vector(1, 0, 0), DimENR_A.Value / 1.5, True)
                projectedLinestring.Transform(transformationMatrix)

                SimplePhysical.Outputs("Support") = projectedLinestring

            End If

            ' Shared frame for Cap, CapCover, Hinge and Support2: a turn of 0.6109 rad, about 35
            ' degrees, about X, moved to Y = CBW/1.135 − L and Z = −CBV/3.6. With the defaults the
            ' offset is (0, −0.17383, −0.02073). It is built every time, whether or not the later
            ' gates pass.
            Dim translation00 As New Vector(0, DimENR_CBW.Value / 1.135 - DimENR_L.Value, -DimENR_CBV.Value / 3.6)
            Dim rotation00 As New Vector(0.6108652381980153, 0, 0)

            transformationMatrix2 = GetTransformationMatrix(translation00, rotation00)

            ' Cap is a regular octagon in the YZ plane, swept A/3 along +X. Its vertices lie on a
            ' circle of radius r = (A/2.5) / (2 sin(π/8)), at 22.5 degrees plus multiples of 45,
            ' so each side is exactly A/2.5. With the defaults the side is 0.03556 and r ≈
            ' 0.04646.
            If DimENR_A.Value / 3 > 0 Then

                Dim translation1 As New Vector(0, 0, 0)
                Dim rotation1 As New Vector(0, 0, 1.5707963267948966)
                transformationMatrix = GetTransformationMatrix(translation1, rotation1)

                ' Combines the Cap's own quarter turn about Z with the shared frame. Matrix
                ' products depend on operand order, so swapping the operands would change where
                ' the part ends up.
                transformationMatrix = transformationMatrix2 * transformationMatrix

                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim posLStr As Collection(Of Position) = New Collection(Of Position)()
                ' Nine points, with the last repeating the first, close the octagon. Every
                ' coordinate is ±r·cos(π/8) or ±r·sin(π/8).
                posLStr.Add(New Position(0, -(Math.Cos(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414)))), -(Math.Sin(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414))))))
                posLStr.Add(New Position(0, -(Math.Sin(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414)))), -(Math.Cos(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414))))))
                posLStr.Add(New Position(0, Math.Sin(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414))), -(Math.Cos(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414))))))
                posLStr.Add(New Position(0, Math.Cos(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414))), -(Math.Sin(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414))))))
                posLStr.Add(New Position(0, Math.Cos(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414))), Math.Sin(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414)))))
                posLStr.Add(New Position(0, Math.Sin(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414))), Math.Cos(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414)))))
                posLStr.Add(New Position(0, -(Math.Sin(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414)))), Math.Cos(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414)))))
                posLStr.Add(New Position(0, -(Math.Cos(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414)))), Math.Sin(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414)))))
                posLStr.Add(New Position(0, -(Math.Cos(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414)))), -(Math.Sin(0.39269908169872414) * (DimENR_A.Value / 2.5 / (2 * Math.Sin(0.39269908169872414))))))

                Dim projectedLinestring As Geometry3d = New Projection3d(New LineString3d(posLStr), New Vector(1, 0, 0), DimENR_A.Value / 3, True)
                projectedLinestring.Transform(transformationMatrix)

                SimplePhysical.Outputs("Cap") = projectedLinestring

            End If
            ' CapCover is a thin plate L/64 in Y by H/1.4 in Z, swept A/4 and centred in X and Y
            ' within the shared frame. Its Z offset (H/1.27 − H/1.2)/2 is slightly negative, about
            ' −0.00297 with the defaults.
            If DimENR_A.Value / 4 > 0 Then

                Dim translation1 As New Vector(-(DimENR_A.Value / 4) / 2, -(DimENR_L.Value / 64) / 2, ((DimENR_H.Value / 1.27) - (DimENR_H.Value / 1.2)) / 2)
                Dim rotation1 As New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(translation1, rotation1)

                transformationMatrix = transformationMatrix2 * transformationMatrix

                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim posLStr As Collection(Of Position) = New Collection(Of Position)()
                posLStr.Add(New Position(0, -(DimENR_L.Value / 64) / 2, -(DimENR_H.Value / 1.4) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 64 / 2, -(DimENR_H.Value / 1.4) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 64 / 2, DimENR_H.Value / 1.4 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 64) / 2, DimENR_H.Value / 1.4 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 64) / 2, -(DimENR_H.Value / 1.4) / 2, False))

                Dim projectedLinestring As Geometry3d = New Projection3d(New LineString3d(posLStr), New Vector(1, 0, 0), DimENR_A.Value / 4, True)
                projectedLinestring.Transform(transformationMatrix)

                SimplePhysical.Outputs("CapCover") = projectedLinestring

            End If
            ' Hinge is a cylinder of radius CBW/8 and length A/3.5, offset −A/7 in X, with no turn
            ' of its own before the shared frame. Its Z offset H/3.25 + CBW/8 lifts it above the
            ' frame's origin by the Hinge radius plus a share of H.
            If DimENR_A.Value / 3.5 > 0 Then

                Dim translation2 As New Vector(-(DimENR_A.Value / 3.5) / 2, 0, DimENR_H.Value / 1.3 / 2.5 + DimENR_CBW.Value / 4 / 2)

                Dim rotation2 As New Vector(0, 0, 0)

                transformationMatrix = GetTransformationMatrix(translation2, rotation2)

                transformationMatrix = transformationMatrix2 * transformationMatrix

                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim myProjection = geometryFactory.CreateCylinder(
                            OccurrenceConnection,
                            DimENR_CBW.Value / 4 / 2,
                            DimENR_A.Value / 3.5)

                myProjection.Transform(transformationMatrix)

                SimplePhysical.Outputs("Hinge") = myProjection

            End If
            ' Support2 is a box L/5 in Y by A/1.8 in Z, swept A/3 and centred on X = 0 within the
            ' shared frame. Its Y centre L/10 + A/3 puts its −Y face at Y = A/3, and its Z centre
            ' is −H/7.5.
            If DimENR_A.Value / 3 > 0 Then

                Dim translation1 As New Vector(-(DimENR_A.Value / 3) / 2, DimENR_L.Value / 5 / 2 + DimENR_A.Value / 3, -(DimENR_H.Value / 2.5) / 3)
                Dim rotation1 As New Vector(0, 0, 0)
                transformationMatrix = GetTransformationMatrix(translation1, rotation1)

                transformationMatrix = transformationMatrix2 * transformationMatrix

                geometryFactory.SetActiveMatrix(New Matrix4X4)

                Dim posLStr As Collection(Of Position) = New Collection(Of Position)()
                posLStr.Add(New Position(0, -(DimENR_L.Value / 5) / 2, -(DimENR_A.Value / 1.8) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 5 / 2, -(DimENR_A.Value / 1.8) / 2, False))
                posLStr.Add(New Position(0, DimENR_L.Value / 5 / 2, DimENR_A.Value / 1.8 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 5) / 2, DimENR_A.Value / 1.8 / 2, False))
                posLStr.Add(New Position(0, -(DimENR_L.Value / 5) / 2, -(DimENR_A.Value / 1.8) / 2, False))

                Dim projectedLinestring As Geometry3d = New Projection3d(New LineString3d(posLStr), New Vector(1, 0, 0), DimENR_A.Value / 3, True)
                projectedLinestring.Transform(transformationMatrix)

                SimplePhysical.Outputs("Support2") = projectedLinestring

            End If

        Catch ex As Exception
            ' Throw with no argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Each output follows the same rule. It is skipped if the user deleted it and created when
    ''' absent. Otherwise it is re-placed, unless the user has taken control of its behaviour.
    ''' Independent deletion is allowed only while the user holds that control.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()


        ' _equipment must be assigned before any Create or Evaluate call below, since the port
        ' routines read its part number and matrix. CType throws InvalidCastException if the
        ' occurrence is not an Equipment.
        Try

            ' Initialize reference to Equipment Occurrence
            _equipment = CType(Occurrence, Equipment)

            ' Create Datum point 1
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' A new output is created and placed in one step. The Evaluate routine runs only
                ' on later passes for an output that already exists.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()


                ElseIf IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    EvaluateDatumPoint1(DatumPoint1.Output)

                End If

                ' This flag is recomputed on every pass, including for a just-created output, so
                ' it always follows the current control state.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)

            End If
            'Create Cable Port 1
            If CablePort1.HasBeenDeletedByUser = False Then
                If CablePort1.Output Is Nothing Then
                    ' The port numbers 1 and 2 passed to the CablePort constructor must stay
                    ' distinct, because they tell the two ports of this equipment apart.
                    CablePort1.Output = CreateCablePort1()


                ElseIf IsBehaviorControlledByUser(CablePort1.Output) = False Then
                    EvaluateCablePort1(CablePort1.Output)

                End If

                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)

            End If

            'Create Cable Port 2
            If CablePort2.HasBeenDeletedByUser = False Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()


                ElseIf IsBehaviorControlledByUser(CablePort2.Output) = False Then
                    EvaluateCablePort2(CablePort2.Output)

                End If

                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)

            End If

            ' Compute the Weight & CG:
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Builds cable port 1 for the equipment's part number and then positions it through
    ''' EvaluateCablePort1, so creation and later refresh share one placement routine.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject

        Dim CablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        ' Set the reference geometry of the port
        CablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim businessObject As BusinessObject = CablePort
        ' Position and orient the port
        EvaluateCablePort1(businessObject)

        Return businessObject

    End Function
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)

        Dim CablePort As CablePort = CType(businessObject, CablePort)

        ' Location
        ' Set the placement type of the port
        CablePort.PortConstraint.PortPlacementType = PortPlacementType.Matrix

        Dim Port1TranslationVector As New Vector(0, -DimENR_HU.Value / 2, -DimENR_H.Value / 2 - ((DimENR_HB.Value - DimENR_H.Value) * 1.04))
        Dim Port1RotationVector As New Vector(0, 1.5707963267948966, 0)
        Dim Port1Matrix As Matrix4X4
        ' The port matrix is the equipment matrix times the local port matrix, so the port follows
        ' the equipment when it moves. CType is needed because GetTransformationMatrix returns
        ' Object. The local Z is −(H/2 + (HB − H) * 1.04), which is −0.085328125 with the
        ' defaults, or minus half the Hub length.
        Port1Matrix = _equipment.Matrix * CType(GetTransformationMatrix(Port1TranslationVector, Port1RotationVector), Matrix4X4)


        ' Only the origin and X axis of the combined matrix are used. The (0, π/2, 0) turn maps
        ' local X onto −Z before the equipment matrix is applied.
        CablePort.Location = Port1Matrix.Origin
        CablePort.NormalVector = Port1Matrix.XAxis

    End Sub
    Private Function CreateCablePort2() As BusinessObject

        ' Same construction as port 1, with port number 2.
        Dim CablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)

        ' Set the reference geometry of the port
        CablePort.PortConstraint.ReferenceGeometry = CablePort2.Output

        Dim businessObject As BusinessObject = CablePort
        ' Position and orient the port
        EvaluateCablePort2(businessObject)

        Return businessObject

    End Function
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)

        Dim CablePort As CablePort = CType(businessObject, CablePort)

        ' Location
        ' Set the placement type of the port
        CablePort.PortConstraint.PortPlacementType = PortPlacementType.Matrix

        ' Same as port 1, but with Z = +(H/2 + (HB − H) * 1.04), which is +0.085328125 with the
        ' defaults. The rotation is the same as for port 1.
        Dim Port2TranslationVector As New Vector(0, -DimENR_HU.Value / 2, DimENR_H.Value / 2 + ((DimENR_HB.Value - DimENR_H.Value) * 1.04))
        Dim Port2RotationVector As New Vector(0, 1.5707963267948966, 0)
        Dim Port2Matrix As Matrix4X4
        Port2Matrix = _equipment.Matrix * CType(GetTransformationMatrix(Port2TranslationVector, Port2RotationVector), Matrix4X4)


        CablePort.Location = Port2Matrix.Origin
        CablePort.NormalVector = Port2Matrix.XAxis

    End Sub
    ''' <summary>
    ''' Creates the datum shape on the Design aspect at the local origin with its axis along Z. It
    ''' then runs EvaluateDatumPoint1, so creation and refresh use the same placement.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject

        ' Create the generic shape that represents the datum point 1
        Dim Point As Position = New Position(0, 0, 0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Design, AxisDirection.ZAxis, Point, False)

        Dim businessObject As BusinessObject = shape
        ' Position and orient the datum point 1 properly
        EvaluateDatumPoint1(businessObject)

        Return businessObject

    End Function
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)

        ' Position & orient the datum point

        Dim shape As GenericShape = CType(businessObject, GenericShape)
        ' Resets the datum to the parent's origin on every evaluation. EvaluateAssembly calls this
        ' only while the user does not control the datum's behaviour.
        Dim Point As Position = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(shape, Point)

    End Sub
    ''' <summary>
    ''' Returns Math.Atan of d, an angle in radians between −π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function

    ' CUSTOM WEIGHT/CG INTERFACE:
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
    ''' <summary>
    ''' Holds a flat copy of a catalog PipePortDef's end, size, rating and thickness data in public
    ''' fields, filled once by the constructor.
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
            ' FlangeProjection and SeatingDepth are copied only for termination class 5; for every
            ' other class they are zero. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth keep the catalog values in all cases.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            ' CInt converts the flow direction to Integer before it widens into the Long field.
            FlowDirection = CInt(pipePortDef.FlowDirection)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is split into its numeric size and its unit text, so both fields are needed to
            ' read the size correctly.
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
