Option Explicit On

Imports System.Collections.ObjectModel

Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

<CacheOption(CType(4, CacheOptionType)), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class ENRDeadEndSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Class Data"
    ''' <summary>
    ''' This is set at the start of EvaluateAssembly. The port creation and port evaluation read its
    ''' Part and Matrix, so they must not run before that assignment.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment
#End Region
#Region "Inputs"
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimENR_BD", "Bolt Diameter", 0.00873125)> Public DimENR_BD As InputDouble
    <InputDouble(3, "DimENR_BW", "Bolt Horizontal Distance", 0.066675)> Public DimENR_BW As InputDouble
    <InputDouble(4, "DimENR_H", "Enclosure Height", 0.12938125)> Public DimENR_H As InputDouble
    <InputDouble(5, "DimENR_HB", "Bolt Vertical Distance", 0.149225)> Public DimENR_HB As InputDouble
    <InputDouble(6, "DimENR_HU", "Hub Size", 0.0127)> Public DimENR_HU As InputDouble
    <InputDouble(7, "DimENR_L", "Enclosure Length", 0.174625)> Public DimENR_L As InputDouble
    <InputDouble(8, "DimENR_TH", "Total Height", 0.17145)> Public DimENR_TH As InputDouble
    <InputDouble(9, "DimENR_A", "A", 0.0889)> Public DimENR_A As InputDouble
#End Region

#Region "Outputs"
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort1 As AssemblyOutput

    'Aspect outputs to create the physical data to represent the object.
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))> Public SimplePhysical As AspectDefinition
#End Region

#Region "Methods"
    ''' <summary>
    ''' Builds a 4x4 placement from a translation and three rotation angles in radians, going
    ''' through a quaternion (rtemp, stemp, qtemp, ptemp). Indices 0 to 10 hold the rotation and
    ''' indices 12 to 14 the translation. With all angles zero, rtemp is 1 and the others are 0, so
    ''' indices 0, 5 and 10 are 1 and the rotation is the identity. With Z = π/2, rtemp and ptemp
    ''' are both 0.7071, which gives index 1 = 1, index 4 = -1 and indices 0 and 5 = 0: a quarter
    ''' turn about Z.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)
        Dim w As Double = Math.Sin(eulerAngles.Y / 2)
        Dim z As Double = Math.Cos(eulerAngles.Y / 2)
        Dim q As Double = Math.Sin(eulerAngles.Z / 2)
        Dim p As Double = Math.Cos(eulerAngles.Z / 2)
        Dim Y As Double = Math.Sin(eulerAngles.X / 2)
        Dim X As Double = Math.Cos(eulerAngles.X / 2)
        Dim part1 As Double = z * p
        Dim part2 As Double = w * q
        Dim stemp As Double = (Y * part1 - X * part2)
        Dim qtemp As Double = (X * w * p + Y * z * q)
        Dim ptemp As Double = (X * z * q - Y * w * p)
        Dim rtemp As Double = (X * part1 + Y * part2)
        Dim transformationMatrix = New Matrix4X4()
        transformationMatrix.SetIndexValue(15, 1)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(11, 0)
        transformationMatrix.SetIndexValue(10, (rtemp * rtemp - stemp * stemp - qtemp * qtemp + ptemp * ptemp))
        transformationMatrix.SetIndexValue(9, (2 * qtemp * ptemp - 2 * rtemp * stemp))
        transformationMatrix.SetIndexValue(8, (2 * stemp * ptemp + 2 * rtemp * qtemp))
        transformationMatrix.SetIndexValue(7, 0)
        transformationMatrix.SetIndexValue(6, (2 * qtemp * ptemp + 2 * rtemp * stemp))
        transformationMatrix.SetIndexValue(5, (rtemp * rtemp - stemp * stemp + qtemp * qtemp - ptemp * ptemp))
        transformationMatrix.SetIndexValue(4, (2 * stemp * qtemp - 2 * rtemp * ptemp))
        transformationMatrix.SetIndexValue(3, 0)
        transformationMatrix.SetIndexValue(2, (2 * stemp * ptemp - 2 * rtemp * qtemp))
        transformationMatrix.SetIndexValue(1, (2 * stemp * qtemp + 2 * rtemp * ptemp))
        transformationMatrix.SetIndexValue(0, (rtemp * rtemp + stemp * stemp - qtemp * qtemp - ptemp * ptemp))

        Return transformationMatrix
    End Function
#Region "Output_Construction"
    Protected Overrides Sub ConstructOutputs()
        Try
            'Helper object to handle repositions and common primitive constructions
            Dim geometryHelper As New SymbolGeometryHelper

            'This is the starting point for any position calculations
            Dim LocalOrigin As Vector

            'This is the vector used to perform any reposition logic
            Dim RepositionVector As Vector

            'This is the matrix used to reposition a symbol part
            Dim RepositionMatrix As New Matrix4X4()

            Dim repositionMatrix3 As New Matrix4X4()

            ' Each part is only built when its driving size is positive. A zero or negative size
            ' leaves that output unset rather than creating empty geometry.
            If ((Me.DimENR_A.Value > 0)) Then

                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(-DimENR_A.Value / 2, -(DimENR_L.Value / 2.5) / 2, 0)

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, 0)

                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)

                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim oLineString3dPoints As Collection(Of Position)
                Dim geometry As Geometry3d

                oLineString3dPoints = New Collection(Of Position)

                ' The fifth point repeats the first so the line string forms a closed rectangle
                ' before it is projected along +X.
                oLineString3dPoints.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, (-DimENR_H.Value / 2), False))
                oLineString3dPoints.Add(New Position(0, (DimENR_L.Value / 2.5) / 2, (-DimENR_H.Value / 2), False))
                oLineString3dPoints.Add(New Position(0, (DimENR_L.Value / 2.5) / 2, (DimENR_H.Value / 2), False))
                oLineString3dPoints.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, (DimENR_H.Value / 2), False))
                oLineString3dPoints.Add(New Position(0, -(DimENR_L.Value / 2.5) / 2, (-DimENR_H.Value / 2), False))

                geometry = New Projection3d(New LineString3d(oLineString3dPoints), New Vector(1, 0, 0), DimENR_A.Value, True)
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("Body") = geometry
            End If

            ' L/24 > 0 is the same test as L > 0.
            If (((DimENR_L.Value / 24) > 0)) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(-DimENR_BW.Value / 2, -DimENR_L.Value / 24, -DimENR_HB.Value / 2)

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, Math.PI / 2)
                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)

                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry As Geometry3d
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, Me.DimENR_BD.Value / 2, (Me.DimENR_L.Value / 24))
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("Bolt") = geometry
            End If

            If ((DimENR_L.Value / 24) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(DimENR_BW.Value / 2, -DimENR_L.Value / 24, DimENR_HB.Value / 2)

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, Math.PI / 2)
                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)
                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry As Geometry3d
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, Me.DimENR_BD.Value / 2, (Me.DimENR_L.Value / 24))
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("Bolt2") = geometry
            End If


            If ((DimENR_L.Value / 32) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - (DimENR_L.Value / 32), (DimENR_H.Value / 2.4))

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, Math.PI / 2)
                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)
                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry As Geometry3d
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, (Me.DimENR_BD.Value * 1.2) / 2, (Me.DimENR_L.Value / 32))
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("Bolt3") = geometry
            End If

            If ((DimENR_L.Value / 32) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(-DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - (DimENR_L.Value / 32), (DimENR_H.Value / 2.4))

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, Math.PI / 2)
                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)
                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry As Geometry3d
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, (Me.DimENR_BD.Value * 1.2) / 2, (Me.DimENR_L.Value / 32))
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("Bolt4") = geometry
            End If

            If ((DimENR_L.Value / 32) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(-DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - (DimENR_L.Value / 32), (-DimENR_H.Value / 2.4))

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, Math.PI / 2)
                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)
                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry As Geometry3d
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, (Me.DimENR_BD.Value * 1.2) / 2, (Me.DimENR_L.Value / 32))
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("Bolt5") = geometry
            End If

            If ((DimENR_L.Value / 32) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(DimENR_BW.Value / 2, -DimENR_L.Value / 2.5 - (DimENR_L.Value / 32), (-DimENR_H.Value / 2.4))

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, Math.PI / 2)
                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)
                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())
                Dim geometry As Geometry3d
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, (Me.DimENR_BD.Value * 1.2) / 2, (Me.DimENR_L.Value / 32))
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("Bolt6") = geometry
            End If

            If ((DimENR_A.Value / 4) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(-(DimENR_A.Value / 4) + (DimENR_A.Value / 2), -(DimENR_L.Value / 32) / 2, -(((DimENR_TH.Value - DimENR_H.Value) / 2) / 2) - (DimENR_H.Value / 2) - (((DimENR_TH.Value - DimENR_H.Value) / 2)) + (DimENR_TH.Value))

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, 0)

                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)

                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim oLineString3dPoints As Collection(Of Position)
                Dim geometry As Geometry3d

                oLineString3dPoints = New Collection(Of Position)

                oLineString3dPoints.Add(New Position(0, (-DimENR_L.Value / 32) / 2, (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))
                oLineString3dPoints.Add(New Position(0, (DimENR_L.Value / 32) / 2, (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))
                oLineString3dPoints.Add(New Position(0, (DimENR_L.Value / 32) / 2, ((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                oLineString3dPoints.Add(New Position(0, (-DimENR_L.Value / 32) / 2, ((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                oLineString3dPoints.Add(New Position(0, (-DimENR_L.Value / 32) / 2, (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))

                geometry = New Projection3d(New LineString3d(oLineString3dPoints), New Vector(1, 0, 0), DimENR_A.Value / 4, True)
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("BoltPlacement") = geometry
            End If

            If ((DimENR_A.Value / 2) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(-DimENR_A.Value / 2, -(DimENR_L.Value / 32) / 2, (((DimENR_TH.Value - DimENR_H.Value) / 2) / 2) + (DimENR_H.Value / 2) + (((DimENR_TH.Value - DimENR_H.Value) / 2)) - (DimENR_TH.Value))

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, 0)

                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)

                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim oLineString3dPoints As Collection(Of Position)
                Dim geometry As Geometry3d

                oLineString3dPoints = New Collection(Of Position)

                oLineString3dPoints.Add(New Position(0, (-DimENR_L.Value / 32) / 2, (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))
                oLineString3dPoints.Add(New Position(0, (DimENR_L.Value / 32) / 2, (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))
                oLineString3dPoints.Add(New Position(0, (DimENR_L.Value / 32) / 2, ((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                oLineString3dPoints.Add(New Position(0, (-DimENR_L.Value / 32) / 2, ((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                oLineString3dPoints.Add(New Position(0, (-DimENR_L.Value / 32) / 2, (-((DimENR_TH.Value - DimENR_H.Value) / 2) / 2), False))

                geometry = New Projection3d(New LineString3d(oLineString3dPoints), New Vector(1, 0, 0), DimENR_A.Value / 2, True)
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("BoltPlacement2") = geometry
            End If

            ' The hub is only built when TH > H. Its length (TH-H)/2 is about 0.02103 with the
            ' default inputs.
            If ((((DimENR_TH.Value - DimENR_H.Value) / 2) > 0)) Then


                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(0, -DimENR_HU.Value / 2, -(DimENR_H.Value / 2))

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, Math.PI / 2, 0)

                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)

                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim geometry As Geometry3d

                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, Me.DimENR_HU.Value / 2, ((DimENR_TH.Value - DimENR_H.Value) / 2))
                geometry.Transform(RepositionMatrix)

                'Construct the symbol
                SimplePhysical.Outputs("Filter") = geometry
            End If

            If ((DimENR_A.Value / 1.3) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(-(DimENR_A.Value / 1.3) / 2, -(DimENR_L.Value / 7.2) / 2 - (DimENR_L.Value / 2.5), 0)

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, 0)

                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)

                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim oLineString3dPoints As Collection(Of Position)
                Dim geometry As Geometry3d

                oLineString3dPoints = New Collection(Of Position)

                oLineString3dPoints.Add(New Position(0, (-DimENR_L.Value / 7.2) / 2, (-DimENR_H.Value / 1.5) / 2, False))
                oLineString3dPoints.Add(New Position(0, (DimENR_L.Value / 7.2) / 2, (-DimENR_H.Value / 1.5) / 2, False))
                oLineString3dPoints.Add(New Position(0, (DimENR_L.Value / 7.2) / 2, (DimENR_H.Value / 1.5) / 2, False))
                oLineString3dPoints.Add(New Position(0, (-DimENR_L.Value / 7.2) / 2, (DimENR_H.Value / 1.5) / 2, False))
                oLineString3dPoints.Add(New Position(0, (-DimENR_L.Value / 7.2) / 2, (-DimENR_H.Value / 1.5) / 2, False))

                geometry = New Projection3d(New LineString3d(oLineString3dPoints), New Vector(1, 0, 0), (DimENR_A.Value / 1.3), True)
                geometry.Transform(RepositionMatrix)
                SimplePhysical.Outputs("Support") = geometry
            End If

            ' Shared tilted frame for Body2, Cap and Hinge: it is rotated π/4 about X. With the
            ' default inputs its origin is y = 0.149225/4/1.42 - 0.174625 ≈ -0.14835 and z =
            ' 0.0889/1.2/2.83 - TH/2 ≈ -0.05955. It must be computed before those three blocks use
            ' it.
            LocalOrigin = New Vector(0, (DimENR_HB.Value / 4) / 1.42 - DimENR_L.Value, (DimENR_A.Value / 1.2) / 2.83 - (DimENR_H.Value / 2) - (((DimENR_TH.Value - DimENR_H.Value) / 2)))
            RepositionVector = New Vector(Math.PI / 4, 0, 0)
            repositionMatrix3 = GetTransformationMatrix(LocalOrigin, RepositionVector)

            If ((DimENR_HB.Value / 2.025) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(0, (DimENR_HB.Value / 4), 0)

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, Math.PI / 2)

                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)

                ' Matrix products are not commutative. Keeping repositionMatrix3 on the left is
                ' what applies this part's local offset and turn inside the tilted frame; swapping
                ' the operands moves the part.
                RepositionMatrix = repositionMatrix3 * RepositionMatrix
                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim geometry As Geometry3d

                ' Body2's radius, (A/1.3)/2, is the same as the Support's width along x. Its
                ' length is HB/2.025.
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimENR_A.Value / 1.3) / 2, (DimENR_HB.Value / 2.025))
                geometry.Transform(RepositionMatrix)

                'Construct the symbol
                SimplePhysical.Outputs("Body2") = geometry
            End If

            If ((DimENR_HB.Value / 4) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(0, 0, 0)

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, Math.PI / 2)

                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)

                RepositionMatrix = repositionMatrix3 * RepositionMatrix
                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim geometry As Geometry3d

                ' The cap is slightly wider than Body2: (A/1.2)/2 against (A/1.3)/2, about 0.03704
                ' against 0.03419 with the default A.
                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimENR_A.Value / 1.2) / 2, (DimENR_HB.Value / 4))
                geometry.Transform(RepositionMatrix)

                'Construct the symbol
                SimplePhysical.Outputs("Cap") = geometry
            End If
            If (((DimENR_A.Value / 1.2) / 2) > 0) Then
                'Establish the origin of the local coordinate system
                LocalOrigin = New Vector(-((DimENR_A.Value / 1.2) / 2) / 2, (DimENR_HB.Value / 4), (DimENR_A.Value / 1.3) / 2 + (DimENR_BD.Value / 2))

                'Establish the plane of the local coordinate system for equipment part
                RepositionVector = New Vector(0, 0, 0)

                'Get the transformation matrix for the part
                RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)

                RepositionMatrix = repositionMatrix3 * RepositionMatrix

                'Prepare a matrix for the Body
                geometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim geometry As Geometry3d

                geometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, Me.DimENR_BD.Value / 2, ((DimENR_A.Value / 1.2) / 2))
                geometry.Transform(RepositionMatrix)

                'Construct the symbol
                SimplePhysical.Outputs("Hinge") = geometry
            End If

            LocalOrigin = New Vector(0, (DimENR_HB.Value / 4) / 1.42 - DimENR_L.Value, (DimENR_A.Value / 1.2) / 2.83 - (DimENR_H.Value / 2) - (((DimENR_TH.Value - DimENR_H.Value) / 2)))
            RepositionVector = New Vector(Math.PI / 4, 0, 0)
            repositionMatrix3 = GetTransformationMatrix(LocalOrigin, RepositionVector)

            LocalOrigin = New Vector(0, (DimENR_HB.Value / 4) / 1.42 - DimENR_L.Value, (DimENR_A.Value / 1.2) / 2.83 - (DimENR_H.Value / 2) - (((DimENR_TH.Value - DimENR_H.Value) / 2)))
            RepositionVector = New Vector(Math.PI / 4, 0, 0)
            repositionMatrix3 = GetTransformationMatrix(LocalOrigin, RepositionVector)

            LocalOrigin = New Vector(0, (DimENR_HB.Value / 4) / 1.42 - DimENR_L.Value, (DimENR_A.Value / 1.2) / 2.83 - (DimENR_H.Value / 2) - (((DimENR_TH.Value - DimENR_H.Value) / 2)))
            RepositionVector = New Vector(Math.PI / 4, 0, 0)
            repositionMatrix3 = GetTransformationMatrix(LocalOrigin, RepositionVector)

            LocalOrigin = New Vector(0, (DimENR_HB.Value / 4) / 1.42 - DimENR_L.Value, (DimENR_A.Value / 1.2) / 2.83 - (DimENR_H.Value / 2) - (((DimENR_TH.Value - DimENR_H.Value) / 2)))
            RepositionVector = New Vector(Math.PI / 4, 0, 0)
            repositionMatrix3 = GetTransformationMatrix(LocalOrigin, RepositionVector)

            LocalOrigin = New Vector(0, (DimENR_HB.Value / 4) / 1.42 - DimENR_L.Value, (DimENR_A.Value / 1.2) / 2.83 - (DimENR_H.Value / 2) - (((DimENR_TH.Value - DimENR_H.Value) / 2)))
            RepositionVector = New Vector(Math.PI / 4, 0, 0)
            repositionMatrix3 = GetTransformationMatrix(LocalOrigin, RepositionVector)

            LocalOrigin = New Vector(0, (DimENR_HB.Value / 4) / 1.42 - DimENR_L.Value, (DimENR_A.Value / 1.2) / 2.83 - (DimENR_H.Value / 2) - (((DimENR_TH.Value - DimENR_H.Value) / 2)))
            RepositionVector = New Vector(Math.PI / 4, 0, 0)
            repositionMatrix3 = GetTransformationMatrix(LocalOrigin, RepositionVector)
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub
#End Region

#Region "Capping"

    ''' <summary>
    ''' Override the Evaluate method to provide all the equipment parametric computations
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub EvaluateAssembly()

        ' The equipment must be cast and stored first, because both port routines depend on
        ' _equipment.
        Try
            'Get the equipment object
            _equipment = CType(Me.Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)


            'If the datum point needs to be evaluated
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                'Check if a output already exists
                If Me.DatumPoint1.Output Is Nothing Then
                    'Create a new output
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                Else
                    'If the output is not deleted by the user and the user is not controlling the behavior
                    If Not IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                        'Evaluate the output
                        EvaluateDatumPoint1(Me.DatumPoint1.Output)
                    End If
                End If
                ' This is re-evaluated on every run, so only outputs the user has taken control of
                ' can be deleted on their own.
                Me.DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If

            'If the signal port needs to be evaluated
            If Not Me.CablePort1.HasBeenDeletedByUser Then
                'Check if a output already exists
                If Me.CablePort1.Output Is Nothing Then
                    'Create a new output
                    Me.CablePort1.Output = CreateCablePort1()
                Else
                    'If the output is not deleted by the user and the user is not controlling the behavior
                    If Not IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                        'Evaluate the output
                        EvaluateCablePort1(Me.CablePort1.Output)
                    End If
                End If
                Me.CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If

            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            ' Throw without an argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub

    Private Function CreateCablePort1() As BusinessObject
        'Create a temporary port which will be overridden in the Evaluate function
        Dim cblport As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        cblport.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim outputObject As BusinessObject = cblport

        ' A new port is evaluated straight away, so it gets the same placement a later
        ' re-evaluation would give it.
        EvaluateCablePort1(outputObject)

        'Return the port
        Return outputObject
    End Function

    Private Sub EvaluateCablePort1(ByVal outputObject As BusinessObject)

        'The port should be intialized.
        Dim cblport As CablePort = CType(outputObject, CablePort)

        cblport.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim LocalOrigin As Vector
        ' This must match the hub ("Filter") placement: the same Y offset and the same π/2 turn
        ' about Y, but pushed a further (TH-H)/2. The z value reduces to -TH/2, for example
        ' -0.085725 with the default inputs, so changing the hub means changing the port as well.
        LocalOrigin = New Vector(0, -DimENR_HU.Value / 2, -(DimENR_H.Value / 2) - (((DimENR_TH.Value - DimENR_H.Value) / 2)))
        Dim RepositionVector As Vector
        RepositionVector = New Vector(0, Math.PI / 2, 0)
        Dim RepositionMatrix As Matrix4X4

        'Get the transformation matrix for positioning
        RepositionMatrix = GetTransformationMatrix(LocalOrigin, RepositionVector)
        ' Unlike the shape outputs, the port location is absolute. The local placement is
        ' therefore composed with the equipment matrix, so the port follows the equipment when it
        ' moves or rotates.
        RepositionMatrix = _equipment.Matrix * RepositionMatrix

        cblport.Location = RepositionMatrix.Origin
        ' The normal is taken from the composed matrix, so it also turns with the equipment. For
        ' the π/2 Y rotation, indices 0 to 2 of the local matrix are (0, 0, -1).
        cblport.NormalVector = RepositionMatrix.XAxis

    End Sub

    Private Function CreateDatumPoint1() As BusinessObject
        'Set the origin of the datum point
        Dim localOrigin As Position = New Position(0, 0, 0)
        'Create the datum point
        Dim datumPoint As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), localOrigin, False)

        Dim outputObject As BusinessObject = datumPoint

        ' A new datum point goes through the same evaluation as an existing one, so both end up at
        ' the local origin.
        EvaluateDatumPoint1(outputObject)

        'Return the datum point
        Return outputObject
    End Function

    ''' <summary>
    ''' Resets the datum point to the symbol origin relative to its parent on every evaluation that
    ''' is not under user control.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal outputObject As BusinessObject)
        'Set the origin of the datum point
        Dim localOrigin As Position = New Position(0, 0, 0)
        'The datumPoint should be intialized.
        Dim datumPoint As GenericShape = CType(outputObject, GenericShape)

        'Set the local origin of the datum point
        SetChildPositonRelativeToParent(datumPoint, localOrigin)

    End Sub

#Region "WeightCGRemove"
    ''' <summary>
    ''' The result is in radians, within (-π/2, π/2).
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region

#End Region

#End Region

    ''' <summary>
    ''' Holds a flat copy of a pipe port definition's values.
    ''' </summary>
    Private Class PipingPort

#Region "Properties"
#Region "Nozzle.Piping"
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
#End Region
#End Region

#Region "Constructor"

        Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' The flange projection and seating depth are only kept for flanged terminations. Any
            ' other termination class stores 0 for both, although the raw offset and depth are
            ' still copied into their own fields.
            If pipePortDef.TerminationClass = TerminationClassType.Flanged Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If

            ' The flow direction enum is converted through Integer before it is stored in a Long
            ' field.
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

#End Region

    End Class


End Class
