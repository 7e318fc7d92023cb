' Builds a parametric equipment symbol: eight size inputs drive both the solid shapes of the
' physical aspect and the placement of a datum point and three cable ports. ConstructOutputs draws
' each shape as a profile in a local plane, extrudes or revolves it, and moves it with a matrix
' from GetTransformationMatrix. EvaluateAssembly then creates or refreshes the datum and ports,
' skipping any that the user deleted and leaving alone any that the user controls. Port placement
' multiplies the occurrence's matrix by the same kind of local transform, so EvaluateAssembly must
' store the occurrence in _equipment before any port is created or evaluated. A nested PipingPort
' class copies pipe port data from a reference catalog definition.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

<VariableOutputsAttribute(),
CacheOptionAttribute(CType(4, CacheOptionType)),
SymbolVersionAttribute("1.0.0.0")>
Public Class PLLA_PMS
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Class Data Members"

    ''' <summary>
    ''' Holds the occurrence cast to Equipment; it is assigned at the start of EvaluateAssembly and
    ''' read by every port Create and Evaluate method for its part number and placement matrix, so
    ''' those methods depend on EvaluateAssembly running first.
    ''' </summary>
    Dim _equipment As Equipment
#End Region

#Region "Inputs"

    ''' <summary>
    ''' Index 1 is the catalog part; the size inputs below take indices 2 through 9, and each
    ''' attribute gives a name, a description and a default value.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' DimBMGap1 scales Body1's width (1.6 times) and both cone radii; DimBMGap2 scales the lengths
    ''' of Body1 (1.1 times) and Body2 (1.13 times) and sets the cone length.
    ''' </summary>
    <InputDouble(2, "DimBMGap1", "Body Mount Gap 1", 0.0508
                )>
    Public DimBMGap1 As InputDouble

    <InputDouble(3, "DimBMGap2", "Body Mount Gap 2", 0.52705
               )>
    Public DimBMGap2 As InputDouble

    <InputDouble(4, "DimCPHeight", "Conduit Port Height", 0.08382
               )>
    Public DimCPHeight As InputDouble

    ''' <summary>
    ''' DimHeight sets the slab thicknesses in ConstructOutputs (0.4, 0.3 and 0.1 of it) and,
    ''' together with DimCPHeight, the offset DimHeight - DimCPHeight; with the defaults that offset
    ''' is 0.112268 - 0.08382 = 0.028448.
    ''' </summary>
    <InputDouble(5, "DimHeight", "Height", 0.112268
               )>
    Public DimHeight As InputDouble

    <InputDouble(6, "DimLEDLength", "LED Length", 0.6096
               )>
    Public DimLEDLength As InputDouble

    <InputDouble(7, "DimLEDWidth", "LED Width", 0.150622
               )>
    Public DimLEDWidth As InputDouble

    ''' <summary>
    ''' Ports 1 and 2 sit at plus and minus DimLength/2, which is 0.329438 with the default.
    ''' </summary>
    <InputDouble(8, "DimLength", "Length", 0.658876
               )>
    Public DimLength As InputDouble

    <InputDouble(9, "DimWidth", "Width", 0.17526
               )>
    Public DimWidth As InputDouble


#End Region

#Region "Outputs"

    'Datum Outputs
    <AssemblyOutput(1, "DatumPoint1"),
    CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    'Port Outputs
    <AssemblyOutput(2, "CablePort1"),
    CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' CablePort outputs 1 to 3 pair with the port numbers 1 to 3 passed in CreateCablePort1 to
    ''' CreateCablePort3, and EvaluateAssembly treats all three the same way.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2"),
    CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput

    <AssemblyOutput(4, "CablePort3"),
    CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort3 As AssemblyOutput

#End Region

#Region "Physical Aspect"
    ''' <summary>
    ''' ConstructOutputs stores its shapes in this aspect's Outputs by name: LEDBody1, LEDBody2,
    ''' LEDCover1, LEDCover2, Port1 and Port2.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
#End Region

#Region "PRIVATE METHODS"

    '''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Calculate the Transformation Matrix from the orientation and translation.
    '''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' Turns Euler angles in radians into a unit quaternion built from half-angle sines and
        ' cosines, then expands it into a 4x4 matrix. Indices 0-2, 4-6 and 8-10 hold the images of
        ' the X, Y and Z axes, and 12-14 hold the translation. The function has no As clause, so
        ' it returns Object; callers either assign the result to a Matrix4X4 or DirectCast it.
        Dim sinX2, cosX2, sinY2, cosY2, sinZ2, cosZ2 As Double
        sinY2 = Math.Sin(eulerAngles.Y / 2)
        cosY2 = Math.Cos(eulerAngles.Y / 2)
        sinZ2 = Math.Sin(eulerAngles.Z / 2)
        cosZ2 = Math.Cos(eulerAngles.Z / 2)
        sinX2 = Math.Sin(eulerAngles.X / 2)
        cosX2 = Math.Cos(eulerAngles.X / 2)

        Dim cosY2cosZ2 As Double = cosY2 * cosZ2
        Dim sinY2sinZ2 As Double = sinY2 * sinZ2
        ' This is the quaternion for the product Z·Y·X, so the X rotation applies first; for a
        ' single Y = 90° these give x = z = 0 and y = w = √0.5.
        Dim x As Double = sinX2 * cosY2cosZ2 - cosX2 * sinY2sinZ2
        Dim y As Double = cosX2 * sinY2 * cosZ2 + sinX2 * cosY2 * sinZ2
        Dim z As Double = cosX2 * cosY2 * sinZ2 - sinX2 * sinY2 * cosZ2
        Dim w As Double = cosX2 * cosY2cosZ2 + sinX2 * sinY2sinZ2

        Dim TransformationMat As New Matrix4X4()
        ' Indices 0-2 give where local X lands: for Y = 90° they are w²-y² = 0, 0 and -2wy = -1,
        ' so X maps to (0,0,-1); for Z = 180° (w = 0, z = 1) X maps to (-1,0,0).
        TransformationMat.SetIndexValue(0, (w * w) + (x * x) - (y * y) - (z * z))
        TransformationMat.SetIndexValue(1, 2 * x * y + 2 * w * z)
        TransformationMat.SetIndexValue(2, 2 * x * z - 2 * w * y)
        TransformationMat.SetIndexValue(3, 0)

        TransformationMat.SetIndexValue(4, 2 * x * y - 2 * w * z)
        TransformationMat.SetIndexValue(5, w * w - x * x + y * y - z * z)
        TransformationMat.SetIndexValue(6, 2 * y * z + 2 * w * x)
        TransformationMat.SetIndexValue(7, 0)

        ' Indices 8-10 give where local Z lands; for Y = 90° they are (2wy, 0, w²-y²) = (1,0,0),
        ' so a profile's local Z runs along world X.
        TransformationMat.SetIndexValue(8, 2 * x * z + 2 * w * y)
        TransformationMat.SetIndexValue(9, 2 * y * z - 2 * w * x)
        TransformationMat.SetIndexValue(10, w * w - x * x - y * y + z * z)
        TransformationMat.SetIndexValue(11, 0)

        ' The translation is stored apart from the rotation terms, with 1 at index 15, so the
        ' rotation never changes it.
        TransformationMat.SetIndexValue(12, translation.X)
        TransformationMat.SetIndexValue(13, translation.Y)
        TransformationMat.SetIndexValue(14, translation.Z)
        TransformationMat.SetIndexValue(15, 1)

        Return TransformationMat
    End Function
#End Region

#Region "PROTECTED METHODS"

    '''''''''''''''''''''''''''''''''''''''''''''''''''
    ' construct the equipment model
    '''''''''''''''''''''''''''''''''''''''''''''''''''
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim geomHelper As SymbolGeometryHelper
            Dim conduitPathTranslation, conduitPathRotation As Vector
            Dim symbolGeometry As Geometry3d
            Dim lineString As Collection(Of Position)
            geomHelper = New SymbolGeometryHelper()
            Dim conduitPathTranslationMatrix As New Matrix4X4()
            Dim myTranslationMatrix As New Matrix4X4()
            ' This is a shared shift of -(DimHeight - DimCPHeight) along Z, combined with each
            ' shape's own transform below; its rotation is zero, so the matrix is a pure
            ' translation.
            conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, -(DimHeight.Value - DimCPHeight.Value))
            conduitPathRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 0 * Math.PI / 180)
            myTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)

            ' The second term is always true, so only a positive DimHeight decides; if DimHeight
            ' is zero or negative, LEDBody1, LEDBody2 and LEDCover1 are not set.
            If ((DimHeight.Value * (0.4) > 0) And (True = True)) Then
                'Body1
                conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, -DimCPHeight.Value + (DimHeight.Value))
                ' Y = 90° sends local X to world -Z, so the extrusion along local X runs downward
                ' from the DimHeight offset: Body1 spans DimHeight down to 0.6·DimHeight, both
                ' relative to -DimCPHeight, which is where Body2 begins.
                conduitPathRotation = New Vector(0 * Math.PI / 180, 90 * Math.PI / 180, 0 * Math.PI / 180)
                conduitPathTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)
                conduitPathTranslationMatrix = myTranslationMatrix * conduitPathTranslationMatrix
                ' Resetting the helper to identity keeps the geometry it builds in local
                ' coordinates, so placement comes only from the explicit Transform call.
                geomHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New Collection(Of Position)
                ' The profile lies in the local YZ plane (x = 0) and is closed by repeating its
                ' first point: 1.6·DimBMGap1 wide in Y by 1.1·DimBMGap2 long in Z, which is
                ' 0.08128 by 0.579755 with the defaults.
                lineString.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                lineString.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                lineString.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, DimBMGap2.Value * 1.1 / 2, False))
                lineString.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, DimBMGap2.Value * 1.1 / 2, False))
                lineString.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))

                ' Extrudes the closed profile along local X by 0.4·DimHeight, which is 0.0449072
                ' with the defaults.
                symbolGeometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), (DimHeight.Value * 0.4), True)
                symbolGeometry.Transform(conduitPathTranslationMatrix)
                SimplePhysical.Outputs("LEDBody1") = symbolGeometry
            End If

            If ((DimHeight.Value * (0.3) > 0) And (True = True)) Then
                'Body2
                conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, -DimCPHeight.Value + (DimHeight.Value * 0.6))
                ' Body2 has an offset of 0.6·DimHeight and the same downward extrusion of
                ' 0.3·DimHeight, so it spans 0.6 to 0.3 of DimHeight; its profile is DimWidth by
                ' 1.13·DimBMGap2, or 0.17526 by 0.5955665 with the defaults.
                conduitPathRotation = New Vector(0 * Math.PI / 180, 90 * Math.PI / 180, 0 * Math.PI / 180)
                conduitPathTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)
                conduitPathTranslationMatrix = myTranslationMatrix * conduitPathTranslationMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New Collection(Of Position)
                lineString.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                lineString.Add(New Position(0, DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                lineString.Add(New Position(0, DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                lineString.Add(New Position(0, -DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                lineString.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))

                symbolGeometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), (DimHeight.Value * 0.3), True)
                symbolGeometry.Transform(conduitPathTranslationMatrix)
                SimplePhysical.Outputs("LEDBody2") = symbolGeometry
            End If

            If ((DimHeight.Value * (0.1) > 0) And (True = True)) Then
                'Cover1
                conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, -DimCPHeight.Value + (DimHeight.Value * 0.2))
                ' Y = -90° turns local X to world +Z (y = -√0.5 gives -2wy = +1), so Cover1
                ' extrudes upward from its 0.2·DimHeight offset by 0.1·DimHeight and ends at
                ' 0.3·DimHeight, where Body2 stops; its profile is the DimLEDWidth by DimLEDLength
                ' footprint.
                conduitPathRotation = New Vector(0 * Math.PI / 180, -90 * Math.PI / 180, 0 * Math.PI / 180)
                conduitPathTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)
                conduitPathTranslationMatrix = myTranslationMatrix * conduitPathTranslationMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New Collection(Of Position)
                lineString.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                lineString.Add(New Position(0, DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                lineString.Add(New Position(0, DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                lineString.Add(New Position(0, -DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                lineString.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))


                symbolGeometry = New Projection3d(New LineString3d(lineString), New Vector(1, 0, 0), (DimHeight.Value * 0.1), True)
                symbolGeometry.Transform(conduitPathTranslationMatrix)
                SimplePhysical.Outputs("LEDCover1") = symbolGeometry


            End If

            If ((True) And (True = True)) Then
                'Cover2
                conduitPathTranslation = New Vector(0 * 0.0508, -DimHeight.Value * 0.1, -DimCPHeight.Value + (DimHeight.Value * 0.2))
                conduitPathRotation = New Vector(0 * Math.PI / 180, 90 * Math.PI / 180, 0 * Math.PI / 180)
                conduitPathTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)
                conduitPathTranslationMatrix = myTranslationMatrix * conduitPathTranslationMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                lineString = New Collection(Of Position)
                ' This rectangle is 0.2·DimHeight across in Y and 0.8·DimLEDLength long in Z,
                ' centred on the local origin.
                lineString.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
                lineString.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, DimLEDLength.Value * 0.8 / 2))
                lineString.Add(New Position(0, DimHeight.Value * 0.2 / 2, DimLEDLength.Value * 0.8 / 2))
                lineString.Add(New Position(0, DimHeight.Value * 0.2 / 2, -(DimLEDLength.Value * 0.8) / 2))
                lineString.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))

                ' Turning the rectangle half a revolution (π) about a Z-parallel axis through its
                ' +Y edge sweeps a half-cylinder with radius 0.2·DimHeight and length
                ' 0.8·DimLEDLength, which is 0.0224536 by 0.48768 with the defaults; the Y = 90°
                ' transform lays it along world X.
                symbolGeometry = New Revolution3d(New LineString3d(lineString),
                    New Vector(0, 0, 1),
                New Position(0, (DimHeight.Value * 0.1), 0),
                Math.PI,
                True)
                symbolGeometry.Transform(conduitPathTranslationMatrix)
                SimplePhysical.Outputs("LEDCover2") = symbolGeometry


            End If

            If ((True) And (True = True)) Then
                'Port 1
                conduitPathTranslation = New Vector((DimLength.Value / 2), 0 * 0.0508, 0 * 0.0508)
                ' Z = 180° reverses local X and Y, so the Port1 cone at +DimLength/2 faces the
                ' opposite way from the unrotated Port2 cone at -DimLength/2.
                conduitPathRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 180 * Math.PI / 180)
                conduitPathTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)
                conduitPathTranslationMatrix = myTranslationMatrix * conduitPathTranslationMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                ' The cone radii are 0.25 and 0.3 of DimBMGap1 (0.0127 and 0.01524 with the
                ' defaults). Its length, (DimLength - 1.1·DimBMGap2)/2, equals the distance from
                ' Body1's end to the end of DimLength: (0.658876 - 0.579755)/2 = 0.0395605. A
                ' DimLength shorter than 1.1·DimBMGap2 makes this length negative.
                symbolGeometry = geomHelper.CreateEccentricCone(
                                          OccurrenceConnection, (0.5 * DimBMGap1.Value) / 2, (0.6 * DimBMGap1.Value) / 2, ((DimLength.Value) - (DimBMGap2.Value * 1.1)) / 2, 0)
                symbolGeometry.Transform(conduitPathTranslationMatrix)
                SimplePhysical.Outputs("Port1") = symbolGeometry

            End If


            If ((True) And (True = True)) Then
                'Port 2
                conduitPathTranslation = New Vector((-DimLength.Value / 2), 0 * 0.0508, 0 * 0.0508)
                conduitPathRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 0 * Math.PI / 180)
                conduitPathTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)
                conduitPathTranslationMatrix = myTranslationMatrix * conduitPathTranslationMatrix
                geomHelper.SetActiveMatrix(New Matrix4X4())

                symbolGeometry = geomHelper.CreateEccentricCone(
                                          OccurrenceConnection, (0.5 * DimBMGap1.Value) / 2, (0.6 * DimBMGap1.Value) / 2, ((DimLength.Value) - (DimBMGap2.Value * 1.1)) / 2, 0)
                symbolGeometry.Transform(conduitPathTranslationMatrix)
                SimplePhysical.Outputs("Port2") = symbolGeometry


            End If


            'Port 3
            conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, (-(DimHeight.Value - DimCPHeight.Value)))
            conduitPathRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 0 * Math.PI / 180)
            myTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)

            'Port 4
            conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, (-(DimHeight.Value - DimCPHeight.Value)))
            conduitPathRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 0 * Math.PI / 180)
            myTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)

            'Port 5
            conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, (-(DimHeight.Value - DimCPHeight.Value)))
            conduitPathRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 0 * Math.PI / 180)
            myTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)

            'Port 6
            conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, (-(DimHeight.Value - DimCPHeight.Value)))
            conduitPathRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 0 * Math.PI / 180)
            myTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)

            'Port 7
            conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, (-(DimHeight.Value - DimCPHeight.Value)))
            conduitPathRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 0 * Math.PI / 180)
            myTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)

            'Port 8
            conduitPathTranslation = New Vector(0 * 0.0508, 0 * 0.0508, (-(DimHeight.Value - DimCPHeight.Value)))
            conduitPathRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 0 * Math.PI / 180)
            myTranslationMatrix = GetTransformationMatrix(conduitPathTranslation, conduitPathRotation)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Evaluate"
    '''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Evaluate the symbol definition
    '''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub EvaluateAssembly()

        ' The cast of Occurrence to Equipment must come before every output below, because the
        ' Create and Evaluate methods read _equipment; DirectCast throws if the occurrence is not
        ' Equipment.
        Try


            '***************************************
            'Evaluate method
            '***************************************
            _equipment = DirectCast(Occurrence, Equipment)

            ' Every output follows the same rule: skip it if the user deleted it, create it when
            ' it is missing, and otherwise recompute it only while the user does not control it.
            ' CanDeleteIndependently is then true exactly when the user controls the output.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If (DatumPoint1.Output Is Nothing) Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            'Outputs for Port1 (CablePort)
            If Not CablePort1.HasBeenDeletedByUser Then
                If (CablePort1.Output Is Nothing) Then
                    'the port does not yet exist, create one
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            'Outputs for Port2 (CablePort)
            If Not CablePort2.HasBeenDeletedByUser Then
                If (CablePort2.Output Is Nothing) Then
                    'the port does not yet exist, create one
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            'Outputs for Port3 (CablePort)
            If Not CablePort3.HasBeenDeletedByUser Then
                If (CablePort3.Output Is Nothing) Then
                    'the port does not yet exist, create one
                    CablePort3.Output = CreateCablePort3()
                ElseIf Not IsBehaviorControlledByUser(CablePort3.Output) Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If

            'Weight / CG
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''
    ' Control the lifetime of CablePort1 (CablePort)
    '''''''''''''''''''''''''''''''''''''''''''''
    Private Function CreateCablePort1() As BusinessObject
        ' The local variable shadows the CablePort1 field, so Me.CablePort1 is needed to reach the
        ' assembly output. The second constructor argument numbers the port (1, 2 or 3 across the
        ' three Create methods).
        Dim CablePort1 As CablePort
        CablePort1 = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        CablePort1.PortConstraint.ReferenceGeometry = Me.CablePort1.Output

        Dim port As BusinessObject
        port = CablePort1
        ' The new port is placed at once, so it already has its location and normal when it is
        ' stored as the output.
        EvaluateCablePort1(port)
        Return port
    End Function


    '''''''''''''''''''''''''''''''''''''''''''''
    ' Control the lifetime of CablePort2 (CablePort)
    '''''''''''''''''''''''''''''''''''''''''''''
    Private Function CreateCablePort2() As BusinessObject
        ' Same steps as CreateCablePort1, with port number 2 and the CablePort2 output.
        Dim CablePort2 As CablePort
        CablePort2 = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        CablePort2.PortConstraint.ReferenceGeometry = Me.CablePort2.Output

        Dim port As BusinessObject
        port = CablePort2
        EvaluateCablePort2(port)
        Return port
    End Function


    '''''''''''''''''''''''''''''''''''''''''''''
    ' Control the lifetime of CablePort3 (CablePort)
    '''''''''''''''''''''''''''''''''''''''''''''
    Private Function CreateCablePort3() As BusinessObject
        Dim CablePort3 As CablePort
        CablePort3 = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        CablePort3.PortConstraint.ReferenceGeometry = Me.CablePort3.Output

        Dim port As BusinessObject
        port = CablePort3
        EvaluateCablePort3(port)
        Return port
    End Function


    ''' <summary>
    ''' Places the port on the occurrence. The local transform is multiplied by _equipment.Matrix,
    ''' so the port follows the equipment's position and orientation, and the normal is the
    ''' transformed local X axis. With the defaults the local location is (0.329438, 0, -0.028448),
    ''' and with no rotation the local normal is +X.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort
        ' The assignment has no cast and relies on runtime conversion, so an argument that is not
        ' a CablePort raises InvalidCastException here.
        port = businessObject
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim portTranslation, portRotation As Vector
        portTranslation = New Vector((DimLength.Value / 2), 0 * 0.0508, (-(DimHeight.Value - DimCPHeight.Value)))
        portRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 0 * Math.PI / 180)
        Dim translationMatrix As Matrix4X4

        ' The equipment matrix sits on the left, so it maps the local port frame into the model;
        ' Origin and XAxis are then read from the product.
        translationMatrix = _equipment.Matrix * DirectCast(GetTransformationMatrix(portTranslation, portRotation), Matrix4X4)

        port.Location = translationMatrix.Origin
        port.NormalVector = translationMatrix.XAxis
    End Sub

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim port As CablePort
        port = businessObject
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim portTranslation, portRotation As Vector
        portTranslation = New Vector((-DimLength.Value / 2), 0 * 0.0508, (-(DimHeight.Value - DimCPHeight.Value)))
        ' Z = 180° gives a local normal of (-1,0,0), so Port2 at -DimLength/2 faces away from
        ' Port1 at the opposite end.
        portRotation = New Vector(0 * Math.PI / 180, 0 * Math.PI / 180, 180 * Math.PI / 180)
        Dim translationMatrix As Matrix4X4

        translationMatrix = _equipment.Matrix * DirectCast(GetTransformationMatrix(portTranslation, portRotation), Matrix4X4)

        port.Location = translationMatrix.Origin
        port.NormalVector = translationMatrix.XAxis
    End Sub

    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim port As CablePort
        port = businessObject
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim portTranslation, portRotation As Vector
        portTranslation = New Vector(0 * 0.0508, 0 * 0.0508, 0 * 0.0508)
        ' Y = -90° sends local X to (0,0,1), so Port3 sits at the equipment origin with its normal
        ' along the equipment's +Z.
        portRotation = New Vector(0 * Math.PI / 180, -90 * Math.PI / 180, 0 * Math.PI / 180)
        Dim translationMatrix As Matrix4X4

        translationMatrix = _equipment.Matrix * DirectCast(GetTransformationMatrix(portTranslation, portRotation), Matrix4X4)

        port.Location = translationMatrix.Origin
        port.NormalVector = translationMatrix.XAxis
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' For DatumPoint1 (GenericDatumShape)
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum is created at the origin and then passed through EvaluateDatumPoint1, so
        ' creation and later refreshes use the same positioning code.
        Dim position As Position = New Position(0 * 0.0254, 0 * 0.0254, 0 * 0.0254)
        Dim GenericDatumShape1 As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection),
                                                  position, False)
        Dim datumShape As BusinessObject = GenericDatumShape1
        EvaluateDatumPoint1(datumShape)
        Return datumShape
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datum As GenericShape = DirectCast(businessObject, GenericShape)
        ' A zero offset keeps the datum at its parent's origin on every evaluation.
        Dim translation As Position = New Position(0 * 0.0254, 0 * 0.0254, 0 * 0.0254)
        SetChildPositonRelativeToParent(datum, translation)

    End Sub
    ''' <summary>
    ''' Returns the arctangent in radians, in the range -π/2 to π/2.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region
#Region "Weight/CG methods"

    ''' <summary>
    ''' A flat copy of a catalog pipe port definition; the constructor reads each property once into
    ''' a public field.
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

        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take the catalog values only for flanged
            ' terminations and are zero otherwise, while FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are copied for every termination class.
            If (pipePortDef.TerminationClass = Ingr.SP3D.ReferenceData.Middle.PipePortDef.eTerminationClass.Flange) Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0.0
                SeatingDepth = 0.0
            End If
            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal diameter is split into its numeric size and its unit string.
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

    ''' <summary>
    ''' Implements ICustomWeightCG; EvaluateAssembly calls it last with Occurrence, after the datum
    ''' and all ports have been updated.
    ''' </summary>
    Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

End Class
