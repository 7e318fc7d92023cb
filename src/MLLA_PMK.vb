Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

<CacheOption(CType(4, CacheOptionType)), VariableOutputs, SymbolVersion("1.0.0.0")>
Public Class MLLA_PMK
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    Dim _equipment As Ingr.SP3D.Equipment.Middle.Equipment

    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimBMGap1", "Body Mount Gap 1", 0.0508)>
    Public DimBMGap1 As InputDouble
    <InputDouble(3, "DimBMGap2", "Body Mount Gap 2", 0.52705)>
    Public DimBMGap2 As InputDouble
    <InputDouble(4, "DimBracketThk", "Bracket Thickness", 0.00254)>
    Public DimBracketThk As InputDouble
    <InputDouble(5, "DimClampGap", "Clamp Gap", 0.00508)>
    Public DimClampGap As InputDouble
    <InputDouble(6, "DimClampHeight", "Clamp Height", 0.052324)>
    Public DimClampHeight As InputDouble
    <InputDouble(7, "DimClampWidth", "Clamp Width", 0.0254)>
    Public DimClampWidth As InputDouble
    <InputDouble(8, "DimCPHeight", "Conduit Port Height", 0.08382)>
    Public DimCPHeight As InputDouble
    <InputDouble(9, "DimHeight", "Height", 0.112268)>
    Public DimHeight As InputDouble
    <InputDouble(10, "DimLEDLength", "LED Length", 0.6096)>
    Public DimLEDLength As InputDouble
    <InputDouble(11, "DimLEDWidth", "LED Width", 0.150622)>
    Public DimLEDWidth As InputDouble
    <InputDouble(12, "DimLength", "Length", 0.658876)>
    Public DimLength As InputDouble
    <InputDouble(13, "DimPoleDiameter", "Pole Diameter", 0.04191)>
    Public DimPoleDiameter As InputDouble
    <InputDouble(14, "DimWidth", "Width", 0.17526)>
    Public DimWidth As InputDouble

    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort3 As AssemblyOutput

    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Returns a transformation matrix with the given translation and euler angles (in radians)
    ''' </summary>
    ''' <param name="translation">The translation component of the transformation matrix</param>
    ''' <param name="eulerAngles">The euler angles to be used for the rotation component (in radians)</param>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        'Stash values in x,y,z order to make equations easier to read
        Dim eulerY As Double = eulerAngles.Y
        Dim eulerZ As Double = eulerAngles.Z
        Dim eulerX As Double = eulerAngles.X
        Dim tX As Double = translation.X
        Dim tY As Double = translation.Y
        Dim tZ As Double = translation.Z

        'Create sin/cos of euler angle values for easy access
        '//Note: Euler represents x,y,z rotations
        Dim sy As Double = Math.Sin(eulerY / 2)
        Dim cy As Double = Math.Cos(eulerY / 2)
        Dim sz As Double = Math.Sin(eulerZ / 2)
        Dim cz As Double = Math.Cos(eulerZ / 2)
        Dim sx As Double = Math.Sin(eulerX / 2)
        Dim cx As Double = Math.Cos(eulerX / 2)

        'Create quaternions to represent rotations
        Dim cycz As Double = cy * cz
        Dim sysz As Double = sy * sz
        Dim x As Double = sx * cycz - cx * sysz
        Dim y As Double = cx * sy * cz + sx * cy * sz
        Dim z As Double = cx * cy * sz - sx * sy * cz
        Dim w As Double = cx * cycz + sx * sysz

        'Create rotation matrix from rotations
        Dim rotationMatrix As New Matrix4X4
        rotationMatrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        rotationMatrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        rotationMatrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        rotationMatrix.SetIndexValue(3, 0)

        rotationMatrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        rotationMatrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        rotationMatrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        rotationMatrix.SetIndexValue(7, 0)

        rotationMatrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        rotationMatrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        rotationMatrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        rotationMatrix.SetIndexValue(11, 0)

        rotationMatrix.SetIndexValue(12, tX)
        rotationMatrix.SetIndexValue(13, tY)
        rotationMatrix.SetIndexValue(14, tZ)
        rotationMatrix.SetIndexValue(15, 1)

        Return rotationMatrix

    End Function 'GetTransformationMatrix

    Protected Overrides Sub ConstructOutputs()
        Try
            Dim sg As SymbolGeometryHelper
            Dim oTempGeomBody As Geometry3d
            Dim tempPositions As Collection(Of Position)
            Dim oAxisPosition As Vector
            Dim oAxisVector As Vector
            Dim oTransformMatrix As Matrix4X4
            Dim oSubCompMatrix As Matrix4X4
            Dim oBMGap2SubCompMatrix As Matrix4X4
            Dim oBMGap2FlipSubCompMatrix As Matrix4X4
            Dim oClampHeightSubComp As Matrix4X4
            Dim oClampHeightFlipSubComp As Matrix4X4
            Dim oHeightSubComp As Matrix4X4
            Dim oBMGap1SubCompMatrix As Matrix4X4
            Dim oBMGap2FlipBMGap1SubCompMatrix As Matrix4X4

            'symbol geometry helper for common solids
            sg = New SymbolGeometryHelper()

            'initialize all matrices
            oTransformMatrix = New Matrix4X4()
            oSubCompMatrix = New Matrix4X4()
            oBMGap2SubCompMatrix = New Matrix4X4()
            oBMGap2FlipSubCompMatrix = New Matrix4X4()
            oClampHeightSubComp = New Matrix4X4()
            oClampHeightFlipSubComp = New Matrix4X4()
            oHeightSubComp = New Matrix4X4()
            oBMGap1SubCompMatrix = New Matrix4X4()
            oBMGap2FlipBMGap1SubCompMatrix = New Matrix4X4()

            'initialize all vectors
            oAxisPosition = New Vector(0, 0, 0)
            oAxisVector = New Vector(0, 0, 0)

            'oNoTransform matrix
            oSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'build bmGap2SubCompMatrix, the sub comp level below base body
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'assign a boolean statement to evaluate so that the code executes
            Dim bEvaluate As Boolean = True

            'top half bottom clamp nut a1
            oAxisPosition = New Vector(0, Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow(DimClampGap.Value, 2))) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2 + DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.008))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, 0, 0.008))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, 0, -0.008))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampNutA1") = oTempGeomBody



            'top half bottom clamp nut a2
            oAxisPosition = New Vector(0, -(Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow(DimClampGap.Value, 2))) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2 + DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.008))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, 0, 0.008))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, 0, -0.008))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampNutA2") = oTempGeomBody


            'top half bottom bracket nut a3
            oAxisPosition = New Vector(0, 0, DimClampHeight.Value * 0.8 - DimBracketThk.Value * 1.5)
            oAxisVector = New Vector(0, Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.006))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, 0, 0.006))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, 0, -0.006))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampNutA3") = oTempGeomBody


            'bottom half bottom bracket nut a4
            oAxisPosition = New Vector(0, 0, DimClampHeight.Value * 0.8 + DimBracketThk.Value / 2)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.006))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, 0, 0.006))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, 0, -0.006))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampNutA4") = oTempGeomBody


            'top half bottom clamp plate a1
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, -Math.PI / 2, -Math.PI / 2)

                'transform matrix for the clamp plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the clamp plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateA1") = oTempGeomBody
            End If


            'top half bottom clamp plate a2
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the clamp plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateA2") = oTempGeomBody
            End If


            'top half bottom bracket plate a3.
            If DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2, Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2))
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateA3") = oTempGeomBody
            End If


            'top half bottom bracket plate a4.
            If DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -(Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2), Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2))
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateA4") = oTempGeomBody
            End If


            'top half bottom bracket plate that connects a3 with a4
            If DimBracketThk.Value + (Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) * 2 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -(Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) - DimBracketThk.Value / 2, DimClampHeight.Value * 0.8 - DimBracketThk.Value)
                oAxisVector = New Vector(0, 0, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value + (Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) * 2, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateA5") = oTempGeomBody
            End If


            'top half bottom clamp torus a1
            bEvaluate = True
            oAxisPosition = New Vector(0, Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2), DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            oAxisVector = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), Math.PI / 2)

            'transform matrix for the clamp plate
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid clamp torus plate
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            oTempGeomBody = New Revolution3d(New LineString3d(tempPositions), New Vector(0, 0, 1), New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0), 1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2, True)


            'translate the clamp torus plate to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampTorusA1") = oTempGeomBody


            'top half bottom clamp torus a2
            bEvaluate = True
            oAxisPosition = New Vector(0, -(Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2)), DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            oAxisVector = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), -Math.PI / 2)

            'transform matrix for the clamp plate
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid clamp torus plate
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            oTempGeomBody = New Revolution3d(New LineString3d(tempPositions), New Vector(0, 0, 1), New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0), 1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2, True)

            'translate the clamp torus plate to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampTorusA2") = oTempGeomBody

            'top half bottom bracket bolt a1
            bEvaluate = True
            oAxisPosition = New Vector(0, 0, DimClampHeight.Value * 0.8 + DimBracketThk.Value / 2 + 0.005)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the bracket bolt
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2SubCompMatrix * oTransformMatrix

            'create a final subcomp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid bracket bolt
            sg.SetActiveMatrix(New Matrix4X4)
            oTempGeomBody = sg.CreateCylinder(OccurrenceConnection, 0.003, 0.003)

            'translate the bracket bolt to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BracketBoltA1") = oTempGeomBody

            'build bmGap2FlipSubCompMatrix, the sub comp level below base body
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2FlipSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'top half top bottom clamp nut b1
            bEvaluate = True
            oAxisPosition = New Vector(0, Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2 + DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.008))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, 0, 0.008))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, 0, -0.008))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampNutB1") = oTempGeomBody

            'top half bottom clamp nut b2
            bEvaluate = True
            oAxisPosition = New Vector(0, -(Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2 + DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.008))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, 0, 0.008))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, 0, -0.008))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampNutB2") = oTempGeomBody

            'top half top bottom bracket nut b3
            bEvaluate = True
            oAxisPosition = New Vector(0, 0, DimClampHeight.Value * 0.8 - DimBracketThk.Value * 1.5)
            oAxisVector = New Vector(0, Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.006))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, 0, 0.006))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, 0, -0.006))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampNutB3") = oTempGeomBody


            'bottom half top bottom bracket nut b4
            bEvaluate = True
            oAxisPosition = New Vector(0, 0, DimClampHeight.Value * 0.8 + DimBracketThk.Value / 2)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.006))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, 0, 0.006))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, 0, -0.006))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampNutB4") = oTempGeomBody

            'top half top clamp plate b1
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, -Math.PI / 2, -Math.PI / 2)

                'transform matrix for the clamp plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the clamp plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateB1") = oTempGeomBody
            End If


            'top half bottom clamp plate b2
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the clamp plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateB2") = oTempGeomBody
            End If


            'top half top bottom bracket plate b3.
            If DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2, Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2))
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateB3") = oTempGeomBody
            End If


            'top half bottom bracket plate b4.
            If DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -(Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2), Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2))
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimClampHeight.Value * 0.8 - Math.Cos(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) - DimBracketThk.Value * 1.5, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateB4") = oTempGeomBody
            End If


            'top half top bottom bracket plate b5
            If DimBracketThk.Value + (Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) * 2 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -(Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) - DimBracketThk.Value / 2, DimClampHeight.Value * 0.8 - DimBracketThk.Value)
                oAxisVector = New Vector(0, 0, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value + (Math.Sin(Math.PI / 2 - (1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2) - Math.Asin(DimClampGap.Value / (DimPoleDiameter.Value / 2)) / 2) * (DimPoleDiameter.Value / 2) + DimBracketThk.Value / 2) * 2, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BotClampPlateB5") = oTempGeomBody
            End If


            'top half bottom clamp torus b1
            bEvaluate = True
            oAxisPosition = New Vector(0, Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2), DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            oAxisVector = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), Math.PI / 2)

            'transform matrix for the clamp plate
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid clamp torus plate
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            oTempGeomBody = New Revolution3d(New LineString3d(tempPositions), New Vector(0, 0, 1), New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0), 1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2, True)


            'translate the clamp torus plate to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampTorusB1") = oTempGeomBody


            'top half bottom clamp torus b2
            bEvaluate = True
            oAxisPosition = New Vector(0, -(Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2))) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2)), DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            oAxisVector = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), -Math.PI / 2)

            'transform matrix for the clamp plate
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid clamp torus plate
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            oTempGeomBody = New Revolution3d(New LineString3d(tempPositions), New Vector(0, 0, 1), New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0), 1.2217304763960306 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2, True)

            'translate the clamp torus plate to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BotClampTorusB2") = oTempGeomBody


            'top half top bottom bracket bolt b1
            bEvaluate = True
            oAxisPosition = New Vector(0, 0, DimClampHeight.Value * 0.8 + DimBracketThk.Value / 2 + 0.005)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the bracket bolt
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipSubCompMatrix * oTransformMatrix

            'create a final subcomp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid bracket bolt
            sg.SetActiveMatrix(New Matrix4X4)
            oTempGeomBody = sg.CreateCylinder(OccurrenceConnection, 0.003, 0.003)

            'translate the bracket bolt to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BracketBoltB1") = oTempGeomBody

            'build clampHeightSubComp matrix, the sub comp level below base body
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'bracket nut a1. Bracket nut must change to the Height rotated
            bEvaluate = True
            oAxisPosition = New Vector(0, DimBMGap1.Value / 2, DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for bracket nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oClampHeightSubComp * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.006))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, 0, 0.006))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, 0, -0.006))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BracketNutA1") = oTempGeomBody


            'bracket nut a2
            bEvaluate = True
            oAxisPosition = New Vector(0, -DimBMGap1.Value / 2, DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for bracket nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oClampHeightSubComp * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.006))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, 0, 0.006))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, 0, -0.006))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BracketNutA2") = oTempGeomBody


            'bracket plate a1
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, DimBMGap1.Value * 0.25, 0)
                oAxisVector = New Vector(0, -Math.PI / 2, -Math.PI / 2)

                'transform matrix for the bracket plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid bracket plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the bracket plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateA1") = oTempGeomBody
            End If


            'bracket plate a2
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -DimBMGap1.Value * 0.25, 0)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the bracket plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid bracket plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the bracket plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateA2") = oTempGeomBody
            End If


            'bracket plate a3.
            If -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, DimBMGap1.Value * 0.25 + DimBracketThk.Value / 2, DimBracketThk.Value)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateA3") = oTempGeomBody
            End If


            'bracket plate a4.
            If -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -DimBMGap1.Value * 0.25 - DimBracketThk.Value / 2, DimBracketThk.Value)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateA4") = oTempGeomBody
            End If


            'Bracket plate that connects a3 with a4
            If DimBMGap1.Value * 0.5 + DimBracketThk.Value * 2 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -DimBMGap1.Value * 0.25 - DimBracketThk.Value, DimClampHeight.Value * 0.2)
                oAxisVector = New Vector(0, 0, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBMGap1.Value * 0.5 + DimBracketThk.Value * 2, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateA5") = oTempGeomBody
            End If


            'build clampHeight flip subcomp matrix base on point parallel to the clampheight flip. The clampheight axis
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightFlipSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'bracket nut b1. Bracket nut must change to the Height rotated
            bEvaluate = True
            oAxisPosition = New Vector(0, DimBMGap1.Value / 2, DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for bracket nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oClampHeightFlipSubComp * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.006))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, 0, 0.006))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, 0, -0.006))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BracketNutB1") = oTempGeomBody


            'bracket nut b2
            bEvaluate = True
            oAxisPosition = New Vector(0, -DimBMGap1.Value / 2, DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for bracket nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oClampHeightFlipSubComp * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.006))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, 0, 0.006))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), 0.003))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.006), -0.003))
            tempPositions.Add(New Position(0, 0, -0.006))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("BracketNutB2") = oTempGeomBody


            'bracket plate b1
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, DimBMGap1.Value * 0.25, 0)
                oAxisVector = New Vector(0, -Math.PI / 2, -Math.PI / 2)

                'transform matrix for the bracket plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightFlipSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid bracket plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the bracket plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateB1") = oTempGeomBody
            End If


            'bracket plate b2
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -DimBMGap1.Value * 0.25, 0)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the bracket plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightFlipSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid bracket plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimBMGap1.Value * 0.4))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBMGap1.Value * 0.3))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the bracket plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateB2") = oTempGeomBody
            End If


            'bracket plate b3.
            If -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, DimBMGap1.Value * 0.25 + DimBracketThk.Value / 2, DimBracketThk.Value)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightFlipSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateB3") = oTempGeomBody
            End If


            'bracket plate b4.
            If -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -DimBMGap1.Value * 0.25 - DimBracketThk.Value / 2, DimBracketThk.Value)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightFlipSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), -DimBracketThk.Value * 1.5 + DimClampHeight.Value * 0.2, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateB4") = oTempGeomBody
            End If


            'bracket plate b5
            If DimBMGap1.Value * 0.5 + DimBracketThk.Value * 2 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -DimBMGap1.Value * 0.25 - DimBracketThk.Value, DimClampHeight.Value * 0.2)
                oAxisVector = New Vector(0, 0, Math.PI / 2)

                'transform matrix for the clamp L plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oClampHeightFlipSubComp * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp L plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimBracketThk.Value / 2, False))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, -DimBracketThk.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBMGap1.Value * 0.5 + DimBracketThk.Value * 2, True)

                'translate the bottom L plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("BracketPlateB5") = oTempGeomBody
            End If


            'build oHeight sub comp matrix oHeightSubComp, bracket plate that was rotated from a5
            oAxisPosition = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'LED Body
            'Create LED body only if height is non zero
            If DimHeight.Value * 0.4 > 0.0 Then
                oAxisPosition = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value)
                oAxisVector = New Vector(0, Math.PI / 2, 0)

                'transform matrix for LED Body
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a final transform matrix
                oTransformMatrix = oHeightSubComp * oTransformMatrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a projection of the LED body
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                tempPositions.Add(New Position(0, (DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                tempPositions.Add(New Position(0, (DimBMGap1.Value * 1.6) / 2, (DimBMGap2.Value * 1.1) / 2, False))
                tempPositions.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, (DimBMGap2.Value * 1.1) / 2, False))
                tempPositions.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimHeight.Value * 0.4, True)

                'translate the LED body to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("LEDBody1") = oTempGeomBody
            End If


            'LED Body 2
            'Create LED body only if height is non zero
            If DimHeight.Value * 0.3 > 0.0 Then
                oAxisPosition = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value * 0.6)
                oAxisVector = New Vector(0, Math.PI / 2, 0)

                'transform matrix for LED Body 2
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a final transform matrix
                oTransformMatrix = oHeightSubComp * oTransformMatrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a projection of the LED body
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                tempPositions.Add(New Position(0, DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                tempPositions.Add(New Position(0, DimWidth.Value / 2, (DimBMGap2.Value * 1.13) / 2, False))
                tempPositions.Add(New Position(0, -DimWidth.Value / 2, (DimBMGap2.Value * 1.13) / 2, False))
                tempPositions.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimHeight.Value * 0.3, True)

                'translate the LED body to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("LEDBody2") = oTempGeomBody
            End If


            'LED Cover 1. Use same axis as LED Body. The LED Cover rendered first will have an opening if the LED Cover rendered second is not the same axis,same coordinates or even bigger than the first
            'Also, the LED Cover rendered first will offset the object in the other direction of the rotation coordinate
            'Create LED cover only if height is non zero
            If DimHeight.Value * 0.1 > 0.0 Then
                oAxisPosition = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value * 0.2)
                oAxisVector = New Vector(0, -Math.PI / 2, 0)

                'transform matrix for LED cover
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a final transform matrix
                oTransformMatrix = oHeightSubComp * oTransformMatrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a projection of the LED cover
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                tempPositions.Add(New Position(0, DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                tempPositions.Add(New Position(0, DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                tempPositions.Add(New Position(0, -DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                tempPositions.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimHeight.Value * 0.1, True)

                'translate the LED cover to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("LEDCover1") = oTempGeomBody
            End If


            'LED Cover 2. Use same axis as LED Body. The LED Cover rendered first will have an opening if the LED Cover rendered second is not the same axis,same coordinates or even bigger than the first
            'Also, the LED Cover rendered first will offset the object in the other direction of the rotation coordinate
            bEvaluate = True
            oAxisPosition = New Vector(0, -DimHeight.Value * 0.1, -DimCPHeight.Value + DimHeight.Value * 0.2)
            oAxisVector = New Vector(0, Math.PI / 2, 0)

            'transform matrix for LED cover
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a final transform matrix
            oTransformMatrix = oHeightSubComp * oTransformMatrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a revolution of the LED cover
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
            tempPositions.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, (DimLEDLength.Value * 0.8) / 2))
            tempPositions.Add(New Position(0, (DimHeight.Value * 0.2) / 2, (DimLEDLength.Value * 0.8) / 2))
            tempPositions.Add(New Position(0, (DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
            tempPositions.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
            oTempGeomBody = New Revolution3d(New LineString3d(tempPositions), New Vector(0, 0, 1), New Position(0, DimHeight.Value * 0.1, 0), Math.PI, True)

            'translate the LED cover to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("LEDCover2") = oTempGeomBody


            'Tapered Port 1 - for the body mounted direction
            'As is, the object suggest that both tapers start from the same point. The positive X direction geometry is mounted along the Y axis.
            'The negative X axis is the taper that goes along the CG of original object
            bEvaluate = True
            oAxisPosition = New Vector(DimLength.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, Math.PI)

            'transform matrix for taper port
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the height matrix and the current compposition
            oTransformMatrix = oHeightSubComp * oTransformMatrix

            'create a final subcomp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid tapered port using eccentric cone
            sg.SetActiveMatrix(New Matrix4X4)
            oTempGeomBody = sg.CreateEccentricCone(Me.OccurrenceConnection, DimBMGap1.Value * 0.5 / 2, DimBMGap1.Value * 0.6 / 2, (DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0)

            'translate the tapered port to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("Port1") = oTempGeomBody


            'Tapered Port 2 - for the body mounted direction
            'As is, the object suggest that both tapers start from the same point. The negative Xdirection geometry is mounted along the Y axis.
            'The negative X axis is the taper that goes along the CG of original object.
            bEvaluate = True
            oAxisPosition = New Vector(-DimLength.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)

            'transform matrix for taper port
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the height matrix and the current compposition
            oTransformMatrix = oHeightSubComp * oTransformMatrix

            'create a final subcomp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid tapered port using eccentric cone
            sg.SetActiveMatrix(New Matrix4X4)
            oTempGeomBody = sg.CreateEccentricCone(Me.OccurrenceConnection, DimBMGap1.Value * 0.5 / 2, DimBMGap1.Value * 0.6 / 2, (DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0)


            'translate the tapered port to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("Port2") = oTempGeomBody

            'build the top clamp sub comp matrix, the sub comp level below base body
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Top Clamp Bolt A1
            bEvaluate = True
            If DimClampGap.Value + DimBracketThk.Value + 0.008 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2)
                oAxisVector = New Vector(0, Math.PI / 2, 0)

                'transform matrix for the clamp bolt
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap1SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid top clamp bolt
                sg.SetActiveMatrix(New Matrix4X4)
                oTempGeomBody = sg.CreateCylinder(OccurrenceConnection, 0.003, DimClampGap.Value + DimBracketThk.Value + 0.008)

                'translate the clamp bolt to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("TopClampBoltA1") = oTempGeomBody
            End If


            'Top Clamp Bolt A2
            bEvaluate = True
            If DimClampGap.Value + DimBracketThk.Value + 0.008 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -(Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, Math.PI / 2, 0)

                'transform matrix for the clamp bolt
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap1SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid top clamp bolt
                sg.SetActiveMatrix(New Matrix4X4)
                oTempGeomBody = sg.CreateCylinder(OccurrenceConnection, 0.003, DimClampGap.Value + DimBracketThk.Value + 0.008)

                'translate the clamp bolt to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("TopClampBoltA2") = oTempGeomBody
            End If


            'top clamp nut a1
            bEvaluate = True
            oAxisPosition = New Vector(0, Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2 + DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap1SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.008))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, 0, 0.008))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, 0, -0.008))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("TopClampNutA1") = oTempGeomBody


            'top clamp nut a2
            bEvaluate = True
            oAxisPosition = New Vector(0, -(Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2 + DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap1SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.008))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, 0, 0.008))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, 0, -0.008))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("TopClampNutA2") = oTempGeomBody


            'top clamp plate a1
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, -Math.PI / 2, -Math.PI / 2)

                'transform matrix for the clamp plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap1SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the clamp plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("TopClampPlateA1") = oTempGeomBody
            End If


            'top clamp plate a2
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap1SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the clamp plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("TopClampPlateA2") = oTempGeomBody
            End If


            'top clamp torus a1
            bEvaluate = True
            oAxisPosition = New Vector(0, Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2), DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            oAxisVector = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), Math.PI / 2)

            'transform matrix for the clamp plate
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap1SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid clamp torus plate
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            oTempGeomBody = New Revolution3d(New LineString3d(tempPositions), New Vector(0, 0, 1), New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0), Math.PI - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2, True)


            'translate the clamp torus plate to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("TopClampTorusA1") = oTempGeomBody


            'build the flipped top clamp sub comp matrix
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap2FlipBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Top Clamp Bolt B1
            bEvaluate = True
            If DimClampGap.Value + DimBracketThk.Value + 0.008 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2)
                oAxisVector = New Vector(0, Math.PI / 2, 0)

                'transform matrix for the clamp bolt
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2FlipBMGap1SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid top clamp bolt
                sg.SetActiveMatrix(New Matrix4X4)
                oTempGeomBody = sg.CreateCylinder(OccurrenceConnection, 0.003, DimClampGap.Value + DimBracketThk.Value + 0.008)

                'translate the clamp bolt to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("TopClampBoltB1") = oTempGeomBody
            End If


            'Top Clamp Bolt B2
            bEvaluate = True
            If DimClampGap.Value + DimBracketThk.Value + 0.008 > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -(Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, Math.PI / 2, 0)

                'transform matrix for the clamp bolt
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2FlipBMGap1SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid top clamp bolt
                sg.SetActiveMatrix(New Matrix4X4)
                oTempGeomBody = sg.CreateCylinder(OccurrenceConnection, 0.003, DimClampGap.Value + DimBracketThk.Value + 0.008)

                'translate the clamp bolt to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("TopClampBoltB2") = oTempGeomBody
            End If


            'top clamp nut b1
            bEvaluate = True
            oAxisPosition = New Vector(0, Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6, DimClampGap.Value / 2 + DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipBMGap1SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.008))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, 0, 0.008))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, 0, -0.008))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("TopClampNutB1") = oTempGeomBody


            'top clamp nut b2
            bEvaluate = True
            oAxisPosition = New Vector(0, -(Math.Sqrt((Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value), 2))) + DimClampWidth.Value * 0.6), DimClampGap.Value / 2 + DimBracketThk.Value)
            oAxisVector = New Vector(0, -Math.PI / 2, 0)

            'transform matrix for the clamp nut
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipBMGap1SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid hex nut
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, 0, -0.008))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, -(Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, 0, 0.008))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), 0.004))
            tempPositions.Add(New Position(0, (Math.Sin(Math.PI / 180 * 60) * 0.008), -0.004))
            tempPositions.Add(New Position(0, 0, -0.008))
            oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), 0.005, True)

            'translate the hex nut to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("TopClampNutB2") = oTempGeomBody


            'top clamp plate b1
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, -Math.PI / 2, -Math.PI / 2)

                'transform matrix for the clamp plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2FlipBMGap1SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the clamp plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("TopClampPlateB1") = oTempGeomBody
            End If


            'top clamp plate b2
            If DimBracketThk.Value > 0.0 And bEvaluate Then
                oAxisPosition = New Vector(0, -Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)), DimClampGap.Value / 2)
                oAxisVector = New Vector(0, -Math.PI / 2, Math.PI / 2)

                'transform matrix for the clamp plate
                oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

                'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
                oTransformMatrix = oBMGap2FlipBMGap1SubCompMatrix * oTransformMatrix

                'create a final sub comp matrix
                oTransformMatrix = oSubCompMatrix * oTransformMatrix

                'create a solid clamp plate
                sg.SetActiveMatrix(New Matrix4X4)
                tempPositions = New Collection(Of Position)
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, 0))
                tempPositions.Add(New Position(0, -DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, -DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value * 0.3, DimClampWidth.Value * 1.2))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, DimClampWidth.Value))
                tempPositions.Add(New Position(0, DimClampWidth.Value / 2, 0))
                oTempGeomBody = New Projection3d(New LineString3d(tempPositions), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'translate the clamp plate to appropriate position
                oTempGeomBody.Transform(oTransformMatrix)
                SimplePhysical.Outputs("TopClampPlateB2") = oTempGeomBody
            End If


            'top clamp torus b1
            bEvaluate = True
            oAxisPosition = New Vector(0, Math.Sqrt(Math.Pow((DimPoleDiameter.Value / 2), 2) - Math.Pow((DimClampGap.Value / 2), 2)) + Math.Cos(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2), DimClampGap.Value / 2 + Math.Sin(Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2))) * (DimBracketThk.Value / 2))
            oAxisVector = New Vector(Math.PI / 2, -Math.PI / 2 - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)), Math.PI / 2)

            'transform matrix for the clamp plate
            oTransformMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'create a sub comp matrix from the multiplication of the inverse matrix and the current compposition
            oTransformMatrix = oBMGap2FlipBMGap1SubCompMatrix * oTransformMatrix

            'create a final sub comp matrix
            oTransformMatrix = oSubCompMatrix * oTransformMatrix

            'create a solid clamp torus plate
            sg.SetActiveMatrix(New Matrix4X4)
            tempPositions = New Collection(Of Position)
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            tempPositions.Add(New Position(0, -DimBracketThk.Value / 2, -DimClampWidth.Value / 2))
            oTempGeomBody = New Revolution3d(New LineString3d(tempPositions), New Vector(0, 0, 1), New Position(0, DimPoleDiameter.Value / 2 + DimBracketThk.Value / 2, 0), Math.PI - Math.Asin(DimClampGap.Value / 2 / (DimPoleDiameter.Value / 2)) * 2, True)

            'translate the clamp torus plate to appropriate position
            oTempGeomBody.Transform(oTransformMatrix)
            SimplePhysical.Outputs("TopClampTorusB1") = oTempGeomBody


            'build matrix at origin
            oAxisPosition = New Vector(0, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'build two current body subcomp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2FlipSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'build two flip CPheight axis
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightFlipSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Create Height sub comp
            oAxisPosition = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current cg sub comp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap2FlipBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Reset both Height subcomp and subcomp matrix for Geometry origin at CG
            oAxisPosition = New Vector(0, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current body sub comp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2FlipSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current body clampheight subcomp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightFlipSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Create Height sub comp
            oAxisPosition = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current cg sub comp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap2FlipBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Reset both Height subcomp and subcomp matrix for Geometry origin at CG
            oAxisPosition = New Vector(0, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current body sub comp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2FlipSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current body clampheight subcomp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightFlipSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Create Height sub comp
            oAxisPosition = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current cg sub comp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap2FlipBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Carry base axis to subcomp matrix
            oAxisPosition = New Vector(0, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current body sub comp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, Math.PI, 0)
            oBMGap2FlipSubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current body clampheight subcomp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, -DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oClampHeightFlipSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Create Height sub comp
            oAxisPosition = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - DimClampHeight.Value)
            oAxisVector = New Vector(0, 0, 0)
            oHeightSubComp = GetTransformationMatrix(oAxisPosition, oAxisVector)

            'Build 2 current cg sub comp matrics
            oAxisPosition = New Vector(DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)
            oAxisPosition = New Vector(-DimBMGap2.Value / 2, 0, 0)
            oAxisVector = New Vector(0, 0, 0)
            oBMGap2FlipBMGap1SubCompMatrix = GetTransformationMatrix(oAxisPosition, oAxisVector)


        Catch ex As Exception
            Throw
        End Try
    End Sub


    Public Overrides Sub EvaluateAssembly()
        Try
            _equipment = CType(Me.Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                If Me.DatumPoint1.Output Is Nothing Then
                    Me.DatumPoint1.Output = Me.CreateDatumPoint1
                ElseIf Not IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                    Me.EvaluateDatumPoint1(Me.DatumPoint1.Output)
                End If
                Me.DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If

            If Not Me.CablePort1.HasBeenDeletedByUser Then
                If Me.CablePort1.Output Is Nothing Then
                    Me.CablePort1.Output = Me.CreateCablePort1
                ElseIf Not IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                    Me.EvaluateCablePort1(Me.CablePort1.Output)
                End If
                Me.CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If

            If Not Me.CablePort2.HasBeenDeletedByUser Then
                If Me.CablePort2.Output Is Nothing Then
                    Me.CablePort2.Output = Me.CreateCablePort2
                ElseIf Not IsBehaviorControlledByUser(Me.CablePort2.Output) Then
                    Me.EvaluateCablePort2(Me.CablePort2.Output)
                End If
                Me.CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort2.Output)
            End If

            If Not Me.CablePort3.HasBeenDeletedByUser Then
                If Me.CablePort3.Output Is Nothing Then
                    Me.CablePort3.Output = Me.CreateCablePort3
                ElseIf Not IsBehaviorControlledByUser(Me.CablePort3.Output) Then
                    Me.EvaluateCablePort3(Me.CablePort3.Output)
                End If
                Me.CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort3.Output)
            End If

            Me.EvaluateWeightCG(Me.Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    Private Function CreateCablePort1() As BusinessObject
        Dim oCablePort1 As CablePort
        Dim oResultant As BusinessObject
        oCablePort1 = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        oCablePort1.PortConstraint.ReferenceGeometry = CablePort1.Output
        oResultant = oCablePort1
        EvaluateCablePort1(oResultant)
        Return oResultant
    End Function
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim oCablePort1 As CablePort
        oCablePort1 = DirectCast(businessObject, CablePort)
        oCablePort1.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim oAxisPosition As New Vector(DimLength.Value / 2, 0, -(DimHeight.Value - DimCPHeight.Value) - DimClampHeight.Value)
        Dim oAxisVector As New Vector(0, 0, 0)
        'transform matrix for the cable port
        Dim oTransformMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oAxisPosition, oAxisVector), Matrix4X4)
        oCablePort1.Location = oTransformMatrix.Origin
        oCablePort1.NormalVector = oTransformMatrix.XAxis
    End Sub

    Private Function CreateCablePort2() As BusinessObject
        Dim oCablePort2 As CablePort
        Dim oResultant As BusinessObject
        oCablePort2 = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        oCablePort2.PortConstraint.ReferenceGeometry = CablePort2.Output
        oResultant = oCablePort2
        EvaluateCablePort2(oResultant)
        Return oResultant
    End Function
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim oCablePort2 As CablePort
        oCablePort2 = DirectCast(businessObject, CablePort)
        oCablePort2.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim oAxisPosition As New Vector(-DimLength.Value / 2, 0, -(DimHeight.Value - DimCPHeight.Value) - DimClampHeight.Value)
        Dim oAxisVector As New Vector(0, 0, Math.PI)
        'transform matrix for the cable port
        Dim oTransformMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oAxisPosition, oAxisVector), Matrix4X4)
        oCablePort2.Location = oTransformMatrix.Origin
        oCablePort2.NormalVector = oTransformMatrix.XAxis
    End Sub

    Private Function CreateCablePort3() As BusinessObject
        Dim oCablePort3 As CablePort
        Dim oResultant As BusinessObject
        oCablePort3 = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        oCablePort3.PortConstraint.ReferenceGeometry = CablePort3.Output
        oResultant = oCablePort3
        EvaluateCablePort3(oResultant)
        Return oResultant
    End Function
    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim oCablePort3 As CablePort
        oCablePort3 = DirectCast(businessObject, CablePort)
        oCablePort3.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim oAxisPosition As New Vector(0, 0, -DimClampHeight.Value)
        Dim oAxisVector As New Vector(0, -Math.PI / 2, 0)
        'transform matrix for the cable port
        Dim oTransformMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(oAxisPosition, oAxisVector), Matrix4X4)
        oCablePort3.Location = oTransformMatrix.Origin
        oCablePort3.NormalVector = oTransformMatrix.XAxis
    End Sub

    Private Function CreateDatumPoint1() As BusinessObject
        Dim oPosition As New Position(0, 0, 0)
        Dim oResultant As BusinessObject
        Dim oDatumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, Ingr.SP3D.Equipment.Middle.Services.AxisDirection), oPosition, False)

        oResultant = oDatumPoint1
        EvaluateDatumPoint1(oResultant)
        Return oResultant
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim oDatumPoint1 As GenericShape
        oDatumPoint1 = DirectCast(businessObject, GenericShape)
        Dim oPosition As New Position(0, 0, 0)
        SetChildPositonRelativeToParent(oDatumPoint1, oPosition)
    End Sub


    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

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

    ' Begin ICustomWeightCG Region

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub

    ' End ICustomWeightCG Region

End Class
