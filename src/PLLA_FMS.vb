' Builds a parametric equipment symbol: a stepped, layered body with a bracket set and two nuts on
' each side, end cones as solids of a physical aspect, one datum point and three cable ports.
' Thirteen numbered dimension inputs drive every size and offset. ConstructOutputs draws each
' solid as a closed profile in the local YZ plane, sweeps it, and moves it with matrices from
' GetTransformationMatrix: first by a placement of its own, then by a side or body frame, then by
' an origin frame. EvaluateAssembly caches the occurrence as equipment before it creates or
' re-places the outputs, because every port method reads that cache.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' VariableOutputs goes with ConstructOutputs, which writes some named outputs only when a guard on
''' their sweep length holds, so the set of outputs can change with the inputs.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class PLLA_FMS
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Set from Occurrence at the start of EvaluateAssembly. CreateCablePort1 to 3 and
    ''' EvaluateCablePort1 to 3 read its Part and Matrix, so they fail with a null reference if they
    ''' run before that assignment.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Inputs bind by the index in each attribute. The last InputDouble argument is the default,
    ''' and every use below reads it through .Value. With the defaults, DimFMHeight − DimHeight =
    ''' 0.12319 − 0.112268 = 0.010922, which is the drop from the upper bracket plane to the lower
    ''' one.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimBMGap1", "Body Mount Gap 1", 0.0508)> Public DimBMGap1 As InputDouble
    <InputDouble(3, "DimBMGap2", "Body Mount Gap 2", 0.52705)> Public DimBMGap2 As InputDouble
    <InputDouble(4, "DimBracketMtGap", "Bracket Mount Gap", 0.04445)> Public DimBracketMtGap As InputDouble
    <InputDouble(5, "DimBracketThk", "Bracket Thickness", 0.00508)> Public DimBracketThk As InputDouble
    <InputDouble(6, "DimCPHeight", "Conduit Port Height", 0.08382)> Public DimCPHeight As InputDouble
    <InputDouble(7, "DimFMGap", "Flush Mount Gap", 0.61595)> Public DimFMGap As InputDouble
    <InputDouble(8, "DimFMHeight", "Flush Mount Height", 0.12319)> Public DimFMHeight As InputDouble
    <InputDouble(9, "DimHeight", "Height", 0.112268)> Public DimHeight As InputDouble
    <InputDouble(10, "DimLEDLength", "LED Length", 0.6096)> Public DimLEDLength As InputDouble
    <InputDouble(11, "DimLEDWidth", "LED Width", 0.150622)> Public DimLEDWidth As InputDouble
    <InputDouble(12, "DimLength", "Length", 0.658876)> Public DimLength As InputDouble
    <InputDouble(13, "DimWidth", "Width", 0.17526)> Public DimWidth As InputDouble

    '''<summary>
    ''' Method for creating transformation matrix
    '''</summary>
    '''<param name="translation">Translation vector</param>
    '''<param name="EulerAngles">Euler angles represented as vector</param>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' Each Euler angle is halved because the rotation is first built as a unit quaternion. X,
        ' Y and Z are the angles about those axes, and s1/c1, s2/c2, s3/c3 are their half-angle
        ' sines and cosines.
        Dim s2 = Math.Sin(eulerAngles.Y / 2)
        Dim c2 = Math.Cos(eulerAngles.Y / 2)
        Dim s3 = Math.Sin(eulerAngles.Z / 2)
        Dim c3 = Math.Cos(eulerAngles.Z / 2)
        Dim s1 = Math.Sin(eulerAngles.X / 2)
        Dim c1 = Math.Cos(eulerAngles.X / 2)

        Dim c2c3 = c2 * c3
        Dim s2s3 = s2 * s3

        ' The quaternion is the product of the Z, Y and X half-angle rotations, so the matrix
        ' applies the X angle first, then Y, then Z. For zero angles x = y = z = 0 and w = 1,
        ' which gives the identity rotation.
        Dim finalResultX = s1 * c2c3 - c1 * s2s3
        Dim finalResultY = c1 * s2 * c3 + s1 * c2 * s3
        Dim finalResultZ = c1 * c2 * s3 - s1 * s2 * c3
        Dim finalResultW = c1 * c2c3 + s1 * s2s3

        ' Layout: elements 0–2 are where the local X axis ends up, 4–6 the Y axis, 8–10 the Z
        ' axis, 12–14 the translation, and 3, 7, 11 are 0 with 15 = 1. EvaluateCablePort1 to 3
        ' rely on this when they read Origin and XAxis.
        Dim returnMatrix As Matrix4X4 = New Matrix4X4

        ' Example for angles (0, 0, π): z = 1 and w = 0, so element 0 = −1 and element 5 = −1. X
        ' and Y flip and Z stays, a half turn about Z. For (0, π/2, 0): w = y = √½, so element 2 =
        ' −2wy = −1 and the X axis maps to −Z.
        returnMatrix.SetIndexValue(0, (finalResultW * finalResultW + finalResultX * finalResultX - finalResultY * finalResultY - finalResultZ * finalResultZ))
        returnMatrix.SetIndexValue(1, (2 * finalResultX * finalResultY + 2 * finalResultW * finalResultZ))
        returnMatrix.SetIndexValue(2, (2 * finalResultX * finalResultZ - 2 * finalResultW * finalResultY))
        returnMatrix.SetIndexValue(3, (0))
        returnMatrix.SetIndexValue(4, (2 * finalResultX * finalResultY - 2 * finalResultW * finalResultZ))
        returnMatrix.SetIndexValue(5, (finalResultW * finalResultW - finalResultX * finalResultX + finalResultY * finalResultY - finalResultZ * finalResultZ))
        returnMatrix.SetIndexValue(6, (2 * finalResultY * finalResultZ + 2 * finalResultW * finalResultX))
        returnMatrix.SetIndexValue(7, (0))
        returnMatrix.SetIndexValue(8, 2 * finalResultX * finalResultZ + 2 * finalResultW * finalResultY)
        returnMatrix.SetIndexValue(9, 2 * finalResultY * finalResultZ - 2 * finalResultW * finalResultX)
        returnMatrix.SetIndexValue(10, finalResultW * finalResultW - finalResultX * finalResultX - finalResultY * finalResultY + finalResultZ * finalResultZ)
        returnMatrix.SetIndexValue(11, (0))
        ' The translation is stored apart from the rotation, so the offset is applied after
        ' rotating and is not itself rotated by the angles.
        returnMatrix.SetIndexValue(12, translation.X)
        returnMatrix.SetIndexValue(13, translation.Y)
        returnMatrix.SetIndexValue(14, translation.Z)
        returnMatrix.SetIndexValue(15, (1))

        Return returnMatrix
    End Function

    '''<summary>
    ''' Construct Outputs for this Assembly
    '''</summary>
    Protected Overrides Sub ConstructOutputs()
        ' The catch rethrows unchanged, so any geometry failure reaches the caller with its
        ' original stack.
        Try

            Dim oSymbolHelper As New SymbolGeometryHelper()

            ' OMatrix is the outermost frame, ActiveMatrix places side A, MirrorMatrix places side
            ' B, FMMatrix places the body stack and end cones, and CPOMatrix is rebuilt for every
            ' solid.
            Dim OMatrix As New Matrix4X4
            Dim ActiveMatrix As New Matrix4X4
            Dim FMMatrix As New Matrix4X4
            Dim MirrorMatrix As New Matrix4X4
            Dim CPOMatrix As New Matrix4X4

            Dim oPosition As Vector = New Vector(0, 0, 0)
            Dim oEulerAngles As Vector = New Vector(0, 0, 0)
            ' Zero translation and zero angles give the identity, per the quaternion note above,
            ' so the final multiply by OMatrix leaves each placement as it is.
            OMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
            ' Side A frame sits at +DimFMGap/2 on X. With the default that is 0.61595 / 2 =
            ' 0.307975 with no rotation, so side A parts only shift.
            oPosition = New Vector(DimFMGap.Value / 2, 0, 0)
            oEulerAngles = New Vector(0, 0, 0)
            ActiveMatrix = GetTransformationMatrix(oPosition, oEulerAngles)

            ' Reused for every solid. Each one is transformed and stored under its own output name
            ' before the variable is overwritten.
            Dim oGeometry As Geometry3d


            'Create the Out of Body Mount geometryy
            '-----------------------------------------------------------------------------------------------
            If DimBMGap1.Value * 1.6 > 0 Then
                ' Bend strip joining the two side A plates. A quarter turn about Z sends the sweep
                ' direction (local X) to +Y, and the −0.8·DimBMGap1 offset centers the
                ' 1.6·DimBMGap1 sweep on Y = 0. With the default that is −0.04064 to +0.04064. It
                ' sits at x from −0.3 to −0.7 times DimBracketMtGap.
                oPosition = New Vector(-DimBracketMtGap.Value * 0.3, -DimBMGap1.Value * 0.8, 0)
                oEulerAngles = New Vector(0, 0, Math.PI / 2)
                CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
                ' The local placement is wrapped first by the side frame and then by the origin
                ' frame. Swapping which side matrix is used is all that separates the A parts from
                ' the B parts.
                CPOMatrix = ActiveMatrix * CPOMatrix
                CPOMatrix = OMatrix * CPOMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
                ' A slanted four-point strip of thickness DimBracketThk. It falls DimFMHeight −
                ' DimHeight (0.010922 by default) over 0.4·DimBracketMtGap (0.01778), linking the
                ' top of plate A1 to the top of plate A2. The fifth point closes the contour.
                Dim recContourList As New Collection(Of Position)()
                recContourList.Add(New Position(0, 0, 0))
                recContourList.Add(New Position(0, 0, -DimBracketThk.Value))
                recContourList.Add(New Position(0, DimBracketMtGap.Value * 0.4, -(DimFMHeight.Value - DimHeight.Value)))
                recContourList.Add(New Position(0, DimBracketMtGap.Value * 0.4, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value))
                recContourList.Add(New Position(0, 0, 0))
                ' If DimBMGap1 is zero or negative, the guard above skips this solid and
                ' "BracketBendA" is not written.
                oGeometry = New Projection3d(New LineString3d(recContourList), New Vector(1, 0, 0), DimBMGap1.Value * 1.6, True)
                oGeometry.Transform(CPOMatrix)
                SimplePhysical.Outputs("BracketBendA") = oGeometry
            End If

            'Create the Bracket Plate A geometry
            '-----------------------------------------------------------------------------------------------
            If DimBracketThk.Value > 0 Then
                ' Upper plate. A quarter turn about Y sends the sweep to −Z, so the plate spans z
                ' from 0 down to −DimBracketThk. Its profile Z axis becomes +X, which with the
                ' −0.3 offset covers x from −0.3 to +0.3 times DimBracketMtGap.
                oPosition = New Vector(-DimBracketMtGap.Value * 0.3, 0, 0)
                oEulerAngles = New Vector(0, Math.PI / 2, 0)
                CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
                CPOMatrix = ActiveMatrix * CPOMatrix
                CPOMatrix = OMatrix * CPOMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
                ' A six-sided outline, 1.6·DimBMGap1 wide at its base, with corners cut from
                ' ±0.8·gap to ±0.6·gap between heights 0.4 and 0.6 times DimBracketMtGap.
                Dim recContourList As New Collection(Of Position)()
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oGeometry = New Projection3d(New LineString3d(recContourList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeometry.Transform(CPOMatrix)
                SimplePhysical.Outputs("BracketPlateA1") = oGeometry
            End If

            If DimBracketThk.Value > 0 Then
                ' Lower plate. Its top, at −(DimFMHeight − DimHeight) + DimBracketThk, meets the
                ' lower end of the bend, and its x start of −0.7·DimBracketMtGap matches the
                ' bend's far edge.
                oPosition = New Vector(-DimBracketMtGap.Value * 0.7, 0, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value)
                ' The extra half turn about Z makes the profile run toward −X instead of +X, so
                ' this plate covers x from −0.7 to −1.3 times DimBracketMtGap. Its center is at
                ' −DimBracketMtGap, where the nuts go.
                oEulerAngles = New Vector(0, Math.PI / 2, Math.PI)
                CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
                CPOMatrix = ActiveMatrix * CPOMatrix
                CPOMatrix = OMatrix * CPOMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
                Dim recContourList As New Collection(Of Position)()
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oGeometry = New Projection3d(New LineString3d(recContourList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeometry.Transform(CPOMatrix)
                SimplePhysical.Outputs("BracketPlateA2") = oGeometry
            End If

            'Create the Nut A geometry
            '-----------------------------------------------------------------------------------------------
            oPosition = New Vector(-DimBracketMtGap.Value, DimBMGap1.Value / 2, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value)
            ' A quarter turn the other way about Y sends the sweep to +Z, so the 0.005-thick nut
            ' stands up from the top face of plate A2. It sits at the plate center in X and at
            ' +DimBMGap1/2 in Y.
            oEulerAngles = New Vector(0, -Math.PI / 2, 0)
            CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
            CPOMatrix = ActiveMatrix * CPOMatrix
            CPOMatrix = OMatrix * CPOMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            Dim tricontourlist As New Collection(Of Position)()
            ' A regular hexagon with corner radius 0.008: the Z points are ±0.008 and ±0.004, and
            ' the Y points are ±sin(60°)·0.008 ≈ ±0.006928. It has no guard, so it is always
            ' written.
            tricontourlist.Add(New Position(0, 0, -0.008))
            tricontourlist.Add(New Position(0, -Math.Sin(Math.PI / 3) * 0.008, -0.004))
            tricontourlist.Add(New Position(0, -Math.Sin(Math.PI / 3) * 0.008, 0.004))
            tricontourlist.Add(New Position(0, 0, 0.008))
            tricontourlist.Add(New Position(0, Math.Sin(Math.PI / 3) * 0.008, 0.004))
            tricontourlist.Add(New Position(0, Math.Sin(Math.PI / 3) * 0.008, -0.004))
            tricontourlist.Add(New Position(0, 0, -0.008))
            oGeometry = New Projection3d(New LineString3d(tricontourlist), New Vector(1, 0, 0), 0.005, True)
            oGeometry.Transform(CPOMatrix)
            SimplePhysical.Outputs("NutA1") = oGeometry

            ' Same nut with Y negated, so the pair sits symmetrically at ±DimBMGap1/2 across the
            ' plate.
            oPosition = New Vector(-DimBracketMtGap.Value, -DimBMGap1.Value / 2, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value)
            oEulerAngles = New Vector(0, -Math.PI / 2, 0)
            CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
            CPOMatrix = ActiveMatrix * CPOMatrix
            CPOMatrix = OMatrix * CPOMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            tricontourlist = New Collection(Of Position)()
            tricontourlist.Add(New Position(0, 0, -0.008))
            tricontourlist.Add(New Position(0, -Math.Sin(Math.PI / 3) * 0.008, -0.004))
            tricontourlist.Add(New Position(0, -Math.Sin(Math.PI / 3) * 0.008, 0.004))
            tricontourlist.Add(New Position(0, 0, 0.008))
            tricontourlist.Add(New Position(0, Math.Sin(Math.PI / 3) * 0.008, 0.004))
            tricontourlist.Add(New Position(0, Math.Sin(Math.PI / 3) * 0.008, -0.004))
            tricontourlist.Add(New Position(0, 0, -0.008))
            oGeometry = New Projection3d(New LineString3d(tricontourlist), New Vector(1, 0, 0), 0.005, True)
            oGeometry.Transform(CPOMatrix)
            SimplePhysical.Outputs("NutA2") = oGeometry

            'Create the Out of Body MountL geometry
            oPosition = New Vector(-DimFMGap.Value / 2, 0, 0)
            ' The side B frame is a half turn about Z plus a shift to −DimFMGap/2. It is a
            ' rotation, not a reflection, so the B solids reuse the A profiles and local
            ' placements unchanged.
            oEulerAngles = New Vector(0, 0, Math.PI)
            MirrorMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
            ' Same guard and profile as the A bend; only the side frame differs.
            If DimBMGap1.Value * 1.6 > 0 Then
                oPosition = New Vector(-DimBracketMtGap.Value * 0.3, -DimBMGap1.Value * 0.8, 0)
                oEulerAngles = New Vector(0, 0, Math.PI / 2)
                CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
                CPOMatrix = MirrorMatrix * CPOMatrix
                CPOMatrix = OMatrix * CPOMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
                Dim recContourList As New Collection(Of Position)()
                recContourList.Add(New Position(0, 0, 0))
                recContourList.Add(New Position(0, 0, -DimBracketThk.Value))
                recContourList.Add(New Position(0, DimBracketMtGap.Value * 0.4, -(DimFMHeight.Value - DimHeight.Value)))
                recContourList.Add(New Position(0, DimBracketMtGap.Value * 0.4, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value))
                recContourList.Add(New Position(0, 0, 0))
                oGeometry = New Projection3d(New LineString3d(recContourList), New Vector(1, 0, 0), DimBMGap1.Value * 1.6, True)
                oGeometry.Transform(CPOMatrix)
                SimplePhysical.Outputs("BracketBendB") = oGeometry
            End If

            'Create the Bracket Plate B geometry
            '-----------------------------------------------------------------------------------------------
            If DimBracketThk.Value > 0 Then
                oPosition = New Vector(-DimBracketMtGap.Value * 0.3, 0, 0)
                oEulerAngles = New Vector(0, Math.PI / 2, 0)
                CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
                ' Plates B1 and B2 repeat A1 and A2 with MirrorMatrix in place of ActiveMatrix,
                ' keeping the same guards on DimBracketThk.
                CPOMatrix = MirrorMatrix * CPOMatrix
                CPOMatrix = OMatrix * CPOMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
                Dim recContourList As New Collection(Of Position)()
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oGeometry = New Projection3d(New LineString3d(recContourList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeometry.Transform(CPOMatrix)
                SimplePhysical.Outputs("BracketPlateB1") = oGeometry
            End If

            If DimBracketThk.Value > 0 Then
                oPosition = New Vector(-DimBracketMtGap.Value * 0.7, 0, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value)
                oEulerAngles = New Vector(0, Math.PI / 2, Math.PI)
                CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
                CPOMatrix = MirrorMatrix * CPOMatrix
                CPOMatrix = OMatrix * CPOMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
                Dim recContourList As New Collection(Of Position)()
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                recContourList.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oGeometry = New Projection3d(New LineString3d(recContourList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                oGeometry.Transform(CPOMatrix)
                SimplePhysical.Outputs("BracketPlateB2") = oGeometry
            End If

            'Create the Nut B geometry
            '-----------------------------------------------------------------------------------------------
            oPosition = New Vector(-DimBracketMtGap.Value, DimBMGap1.Value / 2, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value)
            ' Nuts B repeat nuts A under the side B frame. Their Y offsets swap sign under the
            ' half turn, so the same ±DimBMGap1/2 pair results.
            oEulerAngles = New Vector(0, -Math.PI / 2, 0)
            CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
            CPOMatrix = MirrorMatrix * CPOMatrix
            CPOMatrix = OMatrix * CPOMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            tricontourlist = New Collection(Of Position)()
            tricontourlist.Add(New Position(0, 0, -0.008))
            tricontourlist.Add(New Position(0, -Math.Sin(Math.PI / 3) * 0.008, -0.004))
            tricontourlist.Add(New Position(0, -Math.Sin(Math.PI / 3) * 0.008, 0.004))
            tricontourlist.Add(New Position(0, 0, 0.008))
            tricontourlist.Add(New Position(0, Math.Sin(Math.PI / 3) * 0.008, 0.004))
            tricontourlist.Add(New Position(0, Math.Sin(Math.PI / 3) * 0.008, -0.004))
            tricontourlist.Add(New Position(0, 0, -0.008))
            oGeometry = New Projection3d(New LineString3d(tricontourlist), New Vector(1, 0, 0), 0.005, True)
            oGeometry.Transform(CPOMatrix)
            SimplePhysical.Outputs("NutB1") = oGeometry

            oPosition = New Vector(-DimBracketMtGap.Value, -DimBMGap1.Value / 2, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value)
            oEulerAngles = New Vector(0, -Math.PI / 2, 0)
            CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
            CPOMatrix = MirrorMatrix * CPOMatrix
            CPOMatrix = OMatrix * CPOMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            tricontourlist = New Collection(Of Position)()
            tricontourlist.Add(New Position(0, 0, -0.008))
            tricontourlist.Add(New Position(0, -Math.Sin(Math.PI / 3) * 0.008, -0.004))
            tricontourlist.Add(New Position(0, -Math.Sin(Math.PI / 3) * 0.008, 0.004))
            tricontourlist.Add(New Position(0, 0, 0.008))
            tricontourlist.Add(New Position(0, Math.Sin(Math.PI / 3) * 0.008, 0.004))
            tricontourlist.Add(New Position(0, Math.Sin(Math.PI / 3) * 0.008, -0.004))
            tricontourlist.Add(New Position(0, 0, -0.008))
            oGeometry = New Projection3d(New LineString3d(tricontourlist), New Vector(1, 0, 0), 0.005, True)
            oGeometry.Transform(CPOMatrix)
            SimplePhysical.Outputs("NutB2") = oGeometry

            ' LED
            '-----------------------------------------------------------------------------
            'Define transformation lock matrix
            oPosition = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
            oEulerAngles = New Vector(0, 0, 0)
            ' The body frame sits at z = DimCPHeight − DimFMHeight, −0.03937 with the defaults.
            ' This is the same height EvaluateCablePort1 and 2 use, so the end cones and cable
            ' ports line up.
            FMMatrix = GetTransformationMatrix(oPosition, oEulerAngles)

            ' The first body layer sweeps down (−Z) by 0.4·DimHeight. Its start height in the body
            ' frame adds up to DimHeight − DimFMHeight, the lower bracket plane. With the defaults
            ' it runs from −0.010922 to −0.0558292.
            If DimHeight.Value * 0.4 > 0 Then
                oPosition = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value)
                oEulerAngles = New Vector(0, Math.PI / 2, 0)
                CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
                CPOMatrix = FMMatrix * CPOMatrix
                CPOMatrix = OMatrix * CPOMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
                Dim recContourList As New Collection(Of Position)()
                ' The footprint is 1.6·DimBMGap1 across Y and 1.1·DimBMGap2 along X after the
                ' turn. With the defaults that is 0.08128 by 0.579755.
                recContourList.Add(New Position(0, -DimBMGap1.Value * 1.6 / 2, -DimBMGap2.Value * 1.1 / 2, False))
                recContourList.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, -DimBMGap2.Value * 1.1 / 2, False))
                recContourList.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, DimBMGap2.Value * 1.1 / 2, False))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 1.6 / 2, DimBMGap2.Value * 1.1 / 2, False))
                recContourList.Add(New Position(0, -DimBMGap1.Value * 1.6 / 2, -DimBMGap2.Value * 1.1 / 2, False))
                oGeometry = New Projection3d(New LineString3d(recContourList), New Vector(1, 0, 0), DimHeight.Value * 0.4, True)
                oGeometry.Transform(CPOMatrix)
                SimplePhysical.Outputs("LEDBody1") = oGeometry
            End If

            If DimHeight.Value * 0.3 > 0 Then
                ' The second layer starts at 0.6·DimHeight − DimFMHeight, exactly where the first
                ' ends, and sweeps down another 0.3·DimHeight. It is DimWidth wide and
                ' 1.13·DimBMGap2 long.
                oPosition = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value * 0.6)
                oEulerAngles = New Vector(0, Math.PI / 2, 0)
                CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
                CPOMatrix = FMMatrix * CPOMatrix
                CPOMatrix = OMatrix * CPOMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
                Dim recContourList As New Collection(Of Position)()
                recContourList.Add(New Position(0, -DimWidth.Value / 2, -DimBMGap2.Value * 1.13 / 2, False))
                recContourList.Add(New Position(0, DimWidth.Value / 2, -DimBMGap2.Value * 1.13 / 2, False))
                recContourList.Add(New Position(0, DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                recContourList.Add(New Position(0, -DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                recContourList.Add(New Position(0, -DimWidth.Value / 2, -DimBMGap2.Value * 1.13 / 2, False))
                oGeometry = New Projection3d(New LineString3d(recContourList), New Vector(1, 0, 0), DimHeight.Value * 0.3, True)
                oGeometry.Transform(CPOMatrix)
                SimplePhysical.Outputs("LEDBody2") = oGeometry
            End If

            If DimHeight.Value * 0.1 > 0 Then
                ' Turned −π/2 about Y, so this sweeps upward: it starts at 0.2·DimHeight −
                ' DimFMHeight and rises 0.1·DimHeight to 0.3·DimHeight − DimFMHeight. That is the
                ' bottom of the second layer. With the defaults that is −0.1007364 to −0.0895096.
                oPosition = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value * 0.2)
                oEulerAngles = New Vector(0, -Math.PI / 2, 0)
                CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
                CPOMatrix = FMMatrix * CPOMatrix
                CPOMatrix = OMatrix * CPOMatrix
                oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
                Dim recContourList As New Collection(Of Position)()
                recContourList.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                recContourList.Add(New Position(0, DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                recContourList.Add(New Position(0, DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                recContourList.Add(New Position(0, -DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                recContourList.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                oGeometry = New Projection3d(New LineString3d(recContourList), New Vector(1, 0, 0), DimHeight.Value * 0.1, True)
                oGeometry.Transform(CPOMatrix)
                SimplePhysical.Outputs("LEDCover1") = oGeometry
            End If

            ' A half-round piece under the cover plate. The −0.1·DimHeight Y offset cancels the
            ' revolution axis offset below, so the axis runs along X through Y = 0 at the cover
            ' plate's base height. It has no guard.
            oPosition = New Vector(0, -DimHeight.Value * 0.1, -DimCPHeight.Value + DimHeight.Value * 0.2)
            oEulerAngles = New Vector(0, Math.PI / 2, 0)
            CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
            CPOMatrix = FMMatrix * CPOMatrix
            CPOMatrix = OMatrix * CPOMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4()) 'Create in Origin
            Dim revContourList As New Collection(Of Position)()
            ' A rectangle 0.2·DimHeight across Y and 0.8·DimLEDLength along Z. One long edge lies
            ' on y = +0.1·DimHeight.
            revContourList.Add(New Position(0, -DimHeight.Value * 0.2 / 2, -DimLEDLength.Value * 0.8 / 2))
            revContourList.Add(New Position(0, -DimHeight.Value * 0.2 / 2, DimLEDLength.Value * 0.8 / 2))
            revContourList.Add(New Position(0, DimHeight.Value * 0.2 / 2, DimLEDLength.Value * 0.8 / 2))
            revContourList.Add(New Position(0, DimHeight.Value * 0.2 / 2, -DimLEDLength.Value * 0.8 / 2))
            revContourList.Add(New Position(0, -DimHeight.Value * 0.2 / 2, -DimLEDLength.Value * 0.8 / 2))
            ' Revolving half a turn about a Z-direction axis through that edge gives a half
            ' cylinder of radius 0.2·DimHeight and length 0.8·DimLEDLength.
            oGeometry = New Revolution3d(New LineString3d(revContourList), New Vector(0, 0, 1), New Position(0, DimHeight.Value * 0.1, 0), Math.PI, True)
            oGeometry.Transform(CPOMatrix)
            SimplePhysical.Outputs("LEDCover2") = oGeometry

            'End-Of-Port Line
            oPosition = New Vector(DimLength.Value / 2, 0, 0)
            ' The end cone at +DimLength/2 is turned a half turn about Z, so its local X points
            ' back toward the body center. The cable port at the same spot faces +X.
            oEulerAngles = New Vector(0, 0, Math.PI)
            CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
            CPOMatrix = FMMatrix * CPOMatrix
            CPOMatrix = OMatrix * CPOMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            ' The first two sizes are 0.5 and 0.6 times DimBMGap1, each halved. The length is the
            ' gap from the end to the edge of the first body layer: (0.658876 − 0.579755) / 2 =
            ' 0.0395605 with the defaults. If DimLength is less than 1.1·DimBMGap2, this length
            ' turns negative.
            oGeometry = oSymbolHelper.CreateEccentricCone(OccurrenceConnection, DimBMGap1.Value * 0.5 / 2, DimBMGap1.Value * 0.6 / 2, CDbl(DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0)
            oGeometry.Transform(CPOMatrix)
            SimplePhysical.Outputs("Port1") = oGeometry

            'End-Of-Port Line
            oPosition = New Vector(-DimLength.Value / 2, 0, 0)
            ' The mirror end at −DimLength/2 uses zero angles, since local +X already points
            ' toward the center from that side.
            oEulerAngles = New Vector(0, 0, 0)
            CPOMatrix = GetTransformationMatrix(oPosition, oEulerAngles)
            CPOMatrix = FMMatrix * CPOMatrix
            CPOMatrix = OMatrix * CPOMatrix
            oSymbolHelper.SetActiveMatrix(New Matrix4X4())
            oGeometry = oSymbolHelper.CreateEccentricCone(OccurrenceConnection, DimBMGap1.Value * 0.5 / 2, DimBMGap1.Value * 0.6 / 2, CDbl(DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0)
            oGeometry.Transform(CPOMatrix)
            SimplePhysical.Outputs("Port2") = oGeometry

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''''<summary>
    ''' Evaluate Assembly 
    ''''</summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must run first: every create and evaluate method below dereferences _equipment.
            _equipment = CType(Occurrence, Equipment)

            'Part outputs
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' Each output follows one pattern. It is skipped once the user deletes it, built
                ' when it has no object yet, and otherwise re-placed unless the user has taken
                ' control of its behavior.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    Call EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed exactly when the user controls the output, and
                ' this is recomputed on every evaluation.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Each cable port uses the same create-or-reevaluate pattern as the datum point, in
            ' port order 1, 2, 3.
            If CablePort1.HasBeenDeletedByUser = False Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    Call EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            If CablePort2.HasBeenDeletedByUser = False Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    Call EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            If CablePort3.HasBeenDeletedByUser = False Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                ElseIf Not IsBehaviorControlledByUser(CablePort3.Output) Then
                    Call EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If

            ' Called last, after all outputs exist, with the same occurrence that was cast above.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the port with index 1 for the equipment's part number. It then routes through
    ''' EvaluateCablePort1, so a new port and a re-evaluated port get identical placement.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim Port = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort1.Output
        CreateCablePort1 = Port
        Call EvaluateCablePort1(CreateCablePort1)
    End Function

    ''' <summary>
    ''' Placement type and location are reset on every evaluation, not kept from creation. This is
    ''' why EvaluateAssembly skips this call for user-controlled ports.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim Port = CType(businessObject, CablePort)
        Port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        'Physical Install
        Dim position = New Vector(DimLength.Value / 2, 0, -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
        Dim eulerangles = New Vector(0, 0, 0)
        ' Unlike the symbol solids, the port is placed in model space: the local placement is
        ' composed with the equipment's own matrix.
        Dim pmatrix = _equipment.Matrix * GetTransformationMatrix(position, eulerangles)
        ' By the matrix layout, Origin is the translated point and XAxis the rotated local X. With
        ' zero angles the normal is the equipment's +X.
        Port.Location = pmatrix.Origin
        Port.NormalVector = pmatrix.XAxis
    End Sub

    Private Function CreateCablePort2() As BusinessObject
        Dim Port = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort2.Output
        CreateCablePort2 = Port
        Call EvaluateCablePort2(CreateCablePort2)
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim Port = CType(businessObject, CablePort)
        Port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        'Physical Install
        Dim position = New Vector(-DimLength.Value / 2, 0, -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
        ' The half turn about Z gives this port the equipment's −X normal at −DimLength/2,
        ' opposite to port 1.
        Dim eulerangles = New Vector(0, 0, Math.PI)
        Dim pmatrix = _equipment.Matrix * GetTransformationMatrix(position, eulerangles)
        Port.Location = pmatrix.Origin
        Port.NormalVector = pmatrix.XAxis
    End Sub

    Private Function CreateCablePort3() As BusinessObject
        Dim Port = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        Port.PortConstraint.ReferenceGeometry = CablePort3.Output
        CreateCablePort3 = Port
        Call EvaluateCablePort3(CreateCablePort3)
    End Function

    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim Port = CType(businessObject, CablePort)
        Port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        'Physical Install
        Dim position = New Vector(0, 0, -(DimFMHeight.Value - DimHeight.Value))
        ' By the quaternion note, −π/2 about Y maps local X to +Z, so this port's normal points up
        ' along the equipment Z axis.
        Dim eulerangles = New Vector(0, -Math.PI / 2, 0)
        Dim pmatrix = _equipment.Matrix * GetTransformationMatrix(position, eulerangles)
        Port.Location = pmatrix.Origin
        Port.NormalVector = pmatrix.XAxis
    End Sub


    ''' <summary>
    ''' Each slot is handled by one block in EvaluateAssembly. The number in each attribute is its
    ''' output index.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort3 As AssemblyOutput

    ''' <summary>
    ''' The solids written in ConstructOutputs are stored here, keyed by name.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    Private Function CreateDatumPoint1() As BusinessObject
        'Physical Install
        Dim position = New Position(0, 0, 0)
        ' The datum shape is created at the origin and then passed through EvaluateDatumPoint1
        ' like the ports.
        Dim DatumPoint1 = MyBase.CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), position, False)
        CreateDatumPoint1 = DatumPoint1
        Call EvaluateDatumPoint1(CreateDatumPoint1)
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim DatumPoint1 = CType(businessObject, GenericShape)

        'Physical Install
        Dim position = New Position(0, 0, 0)
        ' Every evaluation pins the datum point back to the parent's origin.
        MyBase.SetChildPositonRelativeToParent(DatumPoint1, position)
    End Sub

    '''<summary>
    ''' Method for computing the arc-tangent
    '''</summary>
    '''<param name="d">Input double value between -inf and +inf</param>
    '''<returns>Returns arc-tangent of given input in radians</returns>
    Private Function ArcTan(ByVal d As Double) As Double
        ' The result lies strictly between −π/2 and π/2; for example ArcTan(1) = π/4 ≈ 0.7854.
        Return System.Math.Atan(d)
    End Function

#Region "     Weights and CG  "

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region

    ''' <summary>
    ''' A plain holder that copies the fields of a PipePortDef. Its only logic is in the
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
            ' The two depth fields are copied only for termination class 5. Every other class gets
            ' 0 for both, while the raw SeatingOrGrooveOrSocketDepth and
            ' FlangeProjectionOrSocketOffset are always copied.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            ' The flow direction value is converted to an integer and then widened to the Long
            ' field.
            FlowDirection = CInt(pipePortDef.FlowDirection)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal size and its units are split into two fields.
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
