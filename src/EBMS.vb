' Builds a parametric equipment symbol from eleven dimension inputs. The physical aspect is drawn
' as extruded boxes, cylinders and one trapezoid, and the same inputs place four cable ports and
' one datum point. ConstructOutputs places each shape with a matrix from GetTransformationMatrix,
' composed with a body matrix or a mount-group matrix, and skips a shape whenever its governing
' size is not positive. EvaluateAssembly first stores the occurrence in _equipment, which every
' port method then reads for its part number and placement matrix. Outputs are created once and
' re-placed on later evaluations unless the user has deleted them or taken control of them.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' The class is declared with VariableOutputs. This matches ConstructOutputs, where the set of
''' named physical outputs changes with the inputs because most shapes are guarded by a size test.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs(), SymbolVersion("1.0.0.0")> Public Class EBMS
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the occurrence cast to Equipment. It is assigned at the start of EvaluateAssembly and
    ''' is read by every CreateCablePort and EvaluateCablePort method, so those methods must run
    ''' only after that assignment.
    ''' </summary>
    Dim _equipment As Equipment

    ''' <summary>
    ''' Holds a field-by-field copy of a PipePortDef. Only two fields, FlangeProjection and
    ''' SeatingDepth, are computed rather than copied directly.
    ''' </summary>
    Private Class PipingPort

        Friend EndPractice As Long
        Friend EndPreparation As Long
        Friend EndStandard As Long
        Friend FlangeOrHubOutsideDiameter As Double
        Friend FlangeOrHubThickness As Double
        Friend FlangeOrMechanicalGrooveWidth As Double
        Friend FlangeProjection As Double
        Friend FlangeProjectionOrSocketOffset As Double
        Friend FlowDirection As Long
        Friend ID As String
        Friend LinerThicknessAtFaceOfFlange As Double
        Friend LinerThicknessAtInsideDiameter As Double
        Friend NPD As Double
        Friend NPDUnitType As String
        Friend PipingInsideDiameter As Double
        Friend PipingOutsideDiameter As Double
        Friend PipingPointBasis As Long
        Friend PortIndex As Long
        Friend PressureRating As Long
        Friend RaisedFaceOrSocketDiameter As Double
        Friend RatingPractice As Long
        Friend ReinforcedWallThickness As Double
        Friend SchedulePractice As Long
        Friend ScheduleThickness As Long
        Friend SeatingDepth As Double
        Friend SeatingOrGrooveOrSocketDepth As Double
        Friend TerminationClass As Long
        Friend TerminationSubClass As Long
        Friend WallThicknessOrGrooveSetback As Double

        ''' <summary>
        ''' Copies each value from the reference-data definition when the object is built. Later
        ''' changes to pipePortDef are not seen by this object.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' When TerminationClass is exactly 5, FlangeProjection and SeatingDepth take the same
            ' values as FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth. Any other
            ' class sets both to zero, while the combined fields below are still copied unchanged.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            Me.FlowDirection = pipePortDef.FlowDirection
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal diameter is split into a numeric size and its unit text, so the two must
            ' be read together to interpret NPD.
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

#Region "Inputs"

    ''' <summary>
    ''' The first argument of each input attribute fixes its index, from 1 to 12; the last numeric
    ''' argument is the default value. Several shapes use DimA - DimB as a unit of size. With the
    ''' defaults this is 0.46355 - 0.43815 = 0.0254.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' DimA and DimB are rarely used alone. The back box and trapezoid use their combination 2*DimB
    ''' - DimA, which is 0.41275 with the defaults. The mount boxes use DimA * 0.15 and DimA - DimB.
    ''' </summary>
    <InputDouble(2, "DimA", "A", 0.46355)> _
    Public DimA As InputDouble
    <InputDouble(3, "DimB", "B", 0.43815)> _
    Public DimB As InputDouble
    <InputDouble(4, "DimC", "C", 0.4826)> _
    Public DimC As InputDouble
    <InputDouble(5, "DimD", "D", 0.1524)> _
    Public DimD As InputDouble
    <InputDouble(6, "DimE", "E", 0.320802)> _
    Public DimE As InputDouble
    <InputDouble(7, "DimF", "F", 0.365252)> _
    Public DimF As InputDouble
    <InputDouble(8, "DimG", "G", 0.308102)> _
    Public DimG As InputDouble
    <InputDouble(9, "DimJ", "J", 0.0508)> _
    Public DimJ As InputDouble
    <InputDouble(10, "DimK", "K", 0.08255)> _
    Public DimK As InputDouble
    <InputDouble(11, "DimL", "L", 0.079502)> _
    Public DimL As InputDouble
    ''' <summary>
    ''' DimM sets the depth-direction offsets and extrusion lengths of most boxes, as fractions such
    ''' as 0.05, 0.2, 0.3 and 0.45 of its value.
    ''' </summary>
    <InputDouble(12, "DimM", "G", 0.26035)> _
    Public DimM As InputDouble

#End Region
    
#Region "Output"

    ''' <summary>
    ''' The datum point is assembly output 1 and the four cable ports are outputs 2 to 5.
    ''' EvaluateAssembly handles each through its own Create and Evaluate pair.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Delete)> _
    Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    ''' <summary>
    ''' All four cable port outputs carry the same attribute, so the IJNOZZLEORIENTATION properties
    ''' are marked read-only on each port alike.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort2 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    <AssemblyOutput(4, "CablePort3"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort3 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    <AssemblyOutput(5, "CablePort4"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort4 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

#End Region

#Region "Aspect"
    ''' <summary>
    ''' Every shape built in ConstructOutputs is stored by name in this aspect's Outputs. Each name
    ''' is assigned only when its guard passes.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

#End Region

#Region "Private Member Function"

    ''' <summary>
    ''' Function to return the transformation matrix based on the translation and the rotational euler angles of the part.
    ''' </summary>
    ''' <param name="translation">Translation vector of the part.</param>
    ''' <param name="eulerAngles">Rotational euler angles of the part.</param>
    ''' <returns>Returns the constructed transformation matrix.</returns>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        '***************************************
        'DO NOT MODIFY THIS FUNCTION IMPLEMENTATION
        '***************************************

        Dim siny As Double = Math.Sin(eulerAngles.Y / 2)
        ' Converts the three Euler angles into a unit quaternion using half-angle sines and
        ' cosines. Y is paired with the y-named terms, Z with the p-named terms and X with the
        ' r-named terms. The function has no declared return type, so it returns Object, and every
        ' caller casts the result with CType to Matrix4X4.
        Dim cosy As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinp As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosp As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinr As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosr As Double = Math.Cos(eulerAngles.X / 2)

        ' These two products are shared by the qx and qw terms, so each is computed once.
        Dim cycp As Double = cosy * cosp
        Dim sysp As Double = siny * sinp

        ' Worked example for the rotation (0, PI, 0): siny = 1, cosy = 0, sinp = 0, cosp = 1, sinr
        ' = 0 and cosr = 1. That gives qx = 0, qy = 1, qz = 0 and qw = 0, a half turn about Y.
        Dim qx As Double = (sinr * cycp) - (cosr * sysp)
        Dim qy As Double = (cosr * siny * cosp) + (sinr * cosy * sinp)
        Dim qz As Double = (cosr * cosy * sinp) - (sinr * siny * cosp)
        Dim qw As Double = (cosr * cycp) + (sinr * sysp)

        ' Fills the matrix as sixteen indexed values. Indices 0-2, 4-6 and 8-10 hold the rotation,
        ' 3, 7 and 11 are zero, and 12-14 hold the translation.
        Dim matrix As Matrix4X4 = New Matrix4X4()

        ' For the (0, PI, 0) example, index 0 = -1, index 5 = 1 and index 10 = -1, so the X and Z
        ' directions are reversed while Y is kept. For (0, PI/2, 0), qy = qw = 0.7071, which gives
        ' indices 0-2 = (0, 0, -1) and 8-10 = (1, 0, 0).
        matrix.SetIndexValue(0, (qw * qw) + (qx * qx) - (qy * qy) - (qz * qz))
        matrix.SetIndexValue(1, (2 * qx * qy) + (2 * qw * qz))
        matrix.SetIndexValue(2, (2 * qx * qz) - (2 * qw * qy))
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, (2 * qx * qy) - (2 * qw * qz))
        matrix.SetIndexValue(5, (qw * qw) - (qx * qx) + (qy * qy) - (qz * qz))
        matrix.SetIndexValue(6, (2 * qy * qz) + (2 * qw * qx))
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, (2 * qx * qz) + (2 * qw * qy))
        matrix.SetIndexValue(9, (2 * qy * qz) - (2 * qw * qx))
        matrix.SetIndexValue(10, (qw * qw) - (qx * qx) - (qy * qy) + (qz * qz))
        matrix.SetIndexValue(11, 0)
        ' Translation goes into indices 12 to 14 and index 15 is 1. A zero translation with zero
        ' angles therefore yields the identity matrix, which is what bodyMatrix becomes in
        ' ConstructOutputs.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        ' The result depends only on the two vectors, so callers can rebuild it on every
        ' evaluation without any stored state.
        Return matrix

    End Function

    ''' <summary>
    ''' Builds every physical shape the same way. Each shape gets a guard on a size, a local matrix
    ''' from a translation and rotation, composition with a group matrix, profile or primitive
    ''' creation, then Transform and assignment to a named output. Shapes whose guard fails are
    ''' omitted instead of being built with zero or negative size.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        ' The catch block only rethrows, so any failure in geometry creation propagates with its
        ' original stack and no outputs are rolled back.
        Try
            'initialize the Symbol geometry helper
            Dim symbolGeometryHelper As SymbolGeometryHelper = New SymbolGeometryHelper()

            ' These start as new matrices but each one is overwritten with a computed transform
            ' before it is used. localMatrix is recomputed for every shape.
            Dim localMatrix As New Matrix4X4()
            Dim bodyMatrix As New Matrix4X4()
            Dim mount1BodyMatrix As New Matrix4X4()
            Dim mount2BodyMatrix As New Matrix4X4()
            Dim mount3BodyMatrix As New Matrix4X4()
            Dim mount4BodyMatrix As New Matrix4X4()
            Dim sideMountBodyMatrix As New Matrix4X4()

            Dim translationVector As Vector
            Dim rotationalVector As Vector

            Dim outputGeometry As Geometry3d

            'Construct the geometry and set the Physical asepct outputs for backbox1
            Dim positionList As Collection(Of Position)

            translationVector = New Vector(0, 0, 0)
            rotationalVector = New Vector(0, 0, 0)
            ' Zero translation and zero angles give q = (0, 0, 0, 1), so bodyMatrix is the
            ' identity. Composing it into each localMatrix therefore leaves placements unchanged
            ' until someone changes these two vectors.
            bodyMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)

            ' The guard tests the extrusion length DimM * 0.45. With the default 0.26035 this is
            ' 0.1171575, so the back box is built.
            If ((DimM.Value * 0.45 > 0.0) = True) Then
                translationVector = New Vector(-DimM.Value * 0.05, 0, 0)
                ' A half turn about Y reverses the local X direction. The extrusion along +X in
                ' the profile frame therefore runs toward -X in the body frame, starting at x =
                ' -DimM * 0.05 (-0.0130175 by default).
                rotationalVector = New Vector(0, Math.PI, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = bodyMatrix * localMatrix
                ' The helper is given a fresh matrix before each shape, so no placement from a
                ' previous shape carries over. The real placement is applied afterward with
                ' Transform.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                ' The profile is a closed rectangle in the plane x = 0. It is DimE * 0.8 wide in Y
                ' and 2*DimB - DimA tall in Z, centred on the origin. The fifth point repeats the
                ' first to close the loop.
                positionList.Add(New Position(0, -(DimE.Value * 0.8) / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                positionList.Add(New Position(0, (DimE.Value * 0.8) / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                positionList.Add(New Position(0, (DimE.Value * 0.8) / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                positionList.Add(New Position(0, -(DimE.Value * 0.8) / 2, (DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                positionList.Add(New Position(0, -(DimE.Value * 0.8) / 2, -(DimB.Value - (DimA.Value - DimB.Value)) / 2, False))
                ' The rectangle is extruded along +X by DimM * 0.45. The final argument requests a
                ' capped solid, as with every Projection3d in this method.
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimM.Value * 0.45, True)
                ' Transform applies the body-frame placement to the finished solid, which was
                ' built around the origin.
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("BackBox1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for conduitcylinder1
            If ((DimB.Value > 0.0) = True) Then
                ' The cylinder has radius DimJ / 2 and length DimB. It is placed at x = -DimK and
                ' z = DimB / 2 and turned a quarter turn about Y. With the defaults it sits at
                ' (-0.08255, 0, 0.219075) with radius 0.0254.
                translationVector = New Vector(-DimK.Value, 0, DimB.Value * 1 / 2)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = bodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' CreateCylinder needs the occurrence connection to create its geometry, unlike
                ' the Projection3d shapes, which are constructed directly.
                outputGeometry = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2, DimB.Value)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("ConduitCylinder1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for conduitcylinder2
            If ((DimB.Value > 0.0) = True) Then
                ' Same as ConduitCylinder1 but shifted by -DimL in Y and built with half the
                ' radius, DimJ / 4. Cable ports 1 and 2 share this x and y.
                translationVector = New Vector(-DimK.Value, -DimL.Value, DimB.Value * 1 / 2)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = bodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                outputGeometry = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimB.Value)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("ConduitCylinder2") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for frontcylinder1
            If ((DimG.Value - DimM.Value > 0.0) = True) Then
                ' Built only when DimG exceeds DimM. The length is their difference, 0.047752 with
                ' the defaults, and the cylinder is reversed by a half turn about Y to start at x
                ' = -DimM.
                translationVector = New Vector(-DimM.Value, DimL.Value / 2, DimC.Value * 0.3)
                rotationalVector = New Vector(0, Math.PI, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = bodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                outputGeometry = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("FrontCylinder1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for frontcylinder2
            If ((DimG.Value - DimM.Value > 0.0) = True) Then
                ' This is a twin of FrontCylinder1 at z = DimC * 0.2 instead of DimC * 0.3. It
                ' shares the same guard, so both appear or neither does.
                translationVector = New Vector(-DimM.Value, DimL.Value / 2, DimC.Value * 0.2)
                rotationalVector = New Vector(0, Math.PI, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = bodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' The radius DimJ / 4 matches ConduitCylinder2 rather than ConduitCylinder1.
                outputGeometry = symbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimJ.Value / 2 / 2, DimG.Value - DimM.Value)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("FrontCylinder2") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for frontprism1
            Dim capped As Boolean
            ' FrontPrism1 is the only physical output here without a size guard, so it is produced
            ' on every evaluation, even when its dimensions are zero or negative.
            capped = True

            ' The prism is placed at x = -DimM * 0.7 and reversed about Y like the back box.
            translationVector = New Vector(-DimM.Value * 0.7, 0, 0)
            rotationalVector = New Vector(0, Math.PI, 0)
            localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
            localMatrix = bodyMatrix * localMatrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

            ' The trapezoid arguments are DimE * 0.7, 2*DimB - DimA, DimE * 0.6, 0.9 times 2*DimB
            ' - DimA, and a depth of DimM * 0.3. capped is passed as True.
            outputGeometry = symbolGeometryHelper.CreateTrapezoid(Me.OccurrenceConnection, (DimE.Value * 0.7), (DimB.Value - (DimA.Value - DimB.Value)), DimE.Value * 0.6, (DimB.Value - (DimA.Value - DimB.Value)) * 0.9, DimM.Value * 0.3, capped)
            ' The fixed 16-value matrix is multiplied after localMatrix, so the trapezoid is
            ' reoriented in its own frame before the placement applies. Swapping the operands
            ' would change the result because matrix products are not commutative.
            outputGeometry.Transform(localMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            Me.SimplePhysical.Outputs("FrontPrism1") = outputGeometry

            'Construct the geometry and set the Physical asepct outputs for hingebox1
            If ((DimM.Value * 0.2 > 0.0) = True) Then
                ' The x offset is -(DimM * 0.125 + DimM * 0.5) = -DimM * 0.625, which is
                ' -0.16271875 by default. The box sits at y = DimF / 2 and z = +DimC * 0.375,
                ' turned a quarter turn about Z.
                translationVector = New Vector(-(DimM.Value * 0.25 / 2 + (DimM.Value * 0.5)), DimF.Value * 1 / 2, +DimC.Value * 0.75 / 2)
                rotationalVector = New Vector(0, 0, -Math.PI / 2)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = bodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimM.Value * 0.25) / 2, -(DimC.Value * 0.3 / 2) / 2, False))
                positionList.Add(New Position(0, (DimM.Value * 0.25) / 2, -(DimC.Value * 0.3 / 2) / 2, False))
                positionList.Add(New Position(0, (DimM.Value * 0.25) / 2, (DimC.Value * 0.3 / 2) / 2, False))
                positionList.Add(New Position(0, -(DimM.Value * 0.25) / 2, (DimC.Value * 0.3 / 2) / 2, False))
                positionList.Add(New Position(0, -(DimM.Value * 0.25) / 2, -(DimC.Value * 0.3 / 2) / 2, False))
                ' The profile is DimM * 0.25 by DimC * 0.15, extruded DimM * 0.2. The guard tests
                ' that same extrusion length.
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimM.Value * 0.2, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("HingeBox1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for hingebox2
            If ((DimM.Value * 0.2 > 0.0) = True) Then
                ' HingeBox2 differs from HingeBox1 only in the sign of z, which mirrors it across
                ' the z = 0 plane.
                translationVector = New Vector(-(DimM.Value * 0.25 / 2 + (DimM.Value * 0.5)), DimF.Value * 1 / 2, -DimC.Value * 0.75 / 2)
                rotationalVector = New Vector(0, 0, -Math.PI / 2)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = bodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimM.Value * 0.25) / 2, -(DimC.Value * 0.3 / 2) / 2, False))
                positionList.Add(New Position(0, (DimM.Value * 0.25) / 2, -(DimC.Value * 0.3 / 2) / 2, False))
                positionList.Add(New Position(0, (DimM.Value * 0.25) / 2, (DimC.Value * 0.3 / 2) / 2, False))
                positionList.Add(New Position(0, -(DimM.Value * 0.25) / 2, (DimC.Value * 0.3 / 2) / 2, False))
                positionList.Add(New Position(0, -(DimM.Value * 0.25) / 2, -(DimC.Value * 0.3 / 2) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimM.Value * 0.2, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("HingeBox2") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for midbox1
            If ((DimM.Value * 0.2 > 0.0) = True) Then
                ' The mid box is the largest panel. It has a full DimE by DimC profile, extruded
                ' DimM * 0.2 and reversed about Y from x = -DimM * 0.5.
                translationVector = New Vector(-DimM.Value * 0.5, 0, 0)
                rotationalVector = New Vector(0, Math.PI, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = bodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))
                positionList.Add(New Position(0, DimE.Value / 2, -DimC.Value / 2, False))
                positionList.Add(New Position(0, DimE.Value / 2, DimC.Value / 2, False))
                positionList.Add(New Position(0, -DimE.Value / 2, DimC.Value / 2, False))
                positionList.Add(New Position(0, -DimE.Value / 2, -DimC.Value / 2, False))
                ' Its guard shares the DimM * 0.2 test with both hinge boxes, so all three are
                ' omitted together when DimM is not positive.
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimM.Value * 0.2, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("MidBox1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount1box1

            translationVector = New Vector(-DimM.Value * 0.05 / 2, 0, 0)
            rotationalVector = New Vector(0, 0, 0)
            ' Mount group 1 is shifted -DimM * 0.025 in X with no rotation. Its three boxes are
            ' composed with this group matrix instead of bodyMatrix, so editing it moves the whole
            ' group together.
            mount1BodyMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)

            ' The guard requires DimA * 0.15 to exceed DimA - DimB. With the defaults this is
            ' 0.0695325 - 0.0254 = 0.0441325, which passes. A box for which DimA - DimB is wider
            ' than 15 percent of DimA is skipped.
            If ((DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0.0) = True) Then
                ' The centre box sits at y = DimD / 2 and z = DimB / 2 - (DimA - DimB) / 2, which
                ' is 0.0762 and 0.206375 by default. It is turned a quarter turn about Y.
                translationVector = New Vector(0, DimD.Value * 1 / 2, DimB.Value * 1 / 2 - (DimA.Value - DimB.Value) / 2)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount1BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                ' The profile is three times DimA - DimB in one direction and DimM * 0.05 in the
                ' other. Its extrusion is the same positive difference that the guard tested.
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount1Box1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount1box2
            If ((DimA.Value * 0.15 > 0.0) = True) Then
                ' The y offset simplifies to DimD / 2 + (DimA - DimB), which is 0.1016 by default,
                ' at z = DimA / 2. Mount1Box3 uses DimD / 2 - (DimA - DimB), which is 0.0508, so
                ' the two flank the centre box.
                translationVector = New Vector(0, DimD.Value * 1 / 2 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount1BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                ' The side boxes use a narrower profile, DimA - DimB wide, and a longer extrusion
                ' of DimA * 0.15. Their guard therefore tests only DimA * 0.15.
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount1Box2") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount1box3
            If ((DimA.Value * 0.15 > 0.0) = True) Then
                ' This is the mirror of Mount1Box2 about y = DimD / 2, with the same profile and
                ' extrusion.
                translationVector = New Vector(0, DimD.Value * 1 / 2 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount1BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount1Box3") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount2box1
            translationVector = New Vector(-DimM.Value * 0.05 / 2, -DimD.Value, 0)
            rotationalVector = New Vector(0, 0, 0)
            ' Mount group 2 repeats group 1 shifted -DimD in Y. The three box blocks below are
            ' identical to group 1 apart from composing with mount2BodyMatrix.
            mount2BodyMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)

            ' Same guard and geometry as Mount1Box1, so groups 1 and 2 always show or hide their
            ' centre boxes together.
            If ((DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0.0) = True) Then
                translationVector = New Vector(0, DimD.Value * 1 / 2, DimB.Value * 1 / 2 - (DimA.Value - DimB.Value) / 2)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount2BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount2Box1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount2box2
            If ((DimA.Value * 0.15 > 0.0) = True) Then
                translationVector = New Vector(0, DimD.Value * 1 / 2 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount2BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount2Box2") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount2box3
            If ((DimA.Value * 0.15 > 0.0) = True) Then
                translationVector = New Vector(0, DimD.Value * 1 / 2 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount2BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount2Box3") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount3box1
            translationVector = New Vector(-DimM.Value * 0.05 / 2, 0, 0)
            rotationalVector = New Vector(0, Math.PI, 0)
            ' Mount group 3 uses group 1's translation but adds a half turn about Y. This reverses
            ' X and Z, mirroring its boxes to the opposite side in Z.
            mount3BodyMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)

            ' Its boxes are otherwise built exactly as in group 1, with the same guards and local
            ' placements.
            If ((DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0.0) = True) Then
                translationVector = New Vector(0, DimD.Value * 1 / 2, DimB.Value * 1 / 2 - (DimA.Value - DimB.Value) / 2)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount3BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount3Box1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount3box2
            If ((DimA.Value * 0.15 > 0.0) = True) Then
                translationVector = New Vector(0, DimD.Value * 1 / 2 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount3BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount3Box2") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount3box3
            If ((DimA.Value * 0.15 > 0.0) = True) Then
                translationVector = New Vector(0, DimD.Value * 1 / 2 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount3BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount3Box3") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount4box1
            translationVector = New Vector(-DimM.Value * 0.05 / 2, -DimD.Value, 0)
            rotationalVector = New Vector(0, Math.PI, 0)
            ' Mount group 4 combines group 2's -DimD shift with group 3's half turn, completing
            ' the four mounts as pairs mirrored in Y and Z.
            mount4BodyMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)

            If ((DimA.Value * 0.15 - (DimA.Value - DimB.Value) > 0.0) = True) Then
                translationVector = New Vector(0, DimD.Value * 1 / 2, DimB.Value * 1 / 2 - (DimA.Value - DimB.Value) / 2)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount4BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, ((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -((DimA.Value - DimB.Value) * 3) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15 - (DimA.Value - DimB.Value), True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount4Box1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount4box2
            If ((DimA.Value * 0.15 > 0.0) = True) Then
                translationVector = New Vector(0, DimD.Value * 1 / 2 - (DimA.Value - DimB.Value) / 2 + (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount4BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount4Box2") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for mount4box3
            If ((DimA.Value * 0.15 > 0.0) = True) Then
                translationVector = New Vector(0, DimD.Value * 1 / 2 + (DimA.Value - DimB.Value) / 2 - (DimA.Value - DimB.Value) * 1.5, DimA.Value * 0.5)
                rotationalVector = New Vector(0, Math.PI / 2, 0)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = mount4BodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, (DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, (DimM.Value * 0.05) / 2, False))
                positionList.Add(New Position(0, -(DimA.Value - DimB.Value) / 2, -(DimM.Value * 0.05) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimA.Value * 0.15, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("Mount4Box3") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for sidemountbox1

            translationVector = New Vector(-DimM.Value * 0.05 / 2, 0, 0)
            rotationalVector = New Vector(0, 0, 0)
            ' The side mounts share one group matrix offset -DimM * 0.025 in X with no rotation.
            sideMountBodyMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)

            ' Both side boxes are guarded by their extrusion length DimE * 0.2, which is 0.0641604
            ' by default.
            If ((DimE.Value * 0.2 > 0.0) = True) Then
                ' SideMountBox1 sits at y = -DimF / 2 and z = DimC * 0.15. It is turned +PI/2
                ' about Z, while SideMountBox2 uses +DimF / 2 and -PI/2, so they point in opposite
                ' directions.
                translationVector = New Vector(0, -DimF.Value * 1 / 2, DimC.Value * 0.15)
                rotationalVector = New Vector(0, 0, Math.PI / 2)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = sideMountBodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                positionList.Add(New Position(0, (DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                positionList.Add(New Position(0, (DimM.Value * 0.05) / 2, (DimC.Value * 0.1) / 2, False))
                positionList.Add(New Position(0, -(DimM.Value * 0.05) / 2, (DimC.Value * 0.1) / 2, False))
                positionList.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                ' The profile is DimM * 0.05 by DimC * 0.1, extruded DimE * 0.2.
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimE.Value * 0.2, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("SideMountBox1") = outputGeometry
            End If

            'Construct the geometry and set the Physical asepct outputs for sidemountbox2
            If ((DimE.Value * 0.2 > 0.0) = True) Then
                translationVector = New Vector(0, DimF.Value * 1 / 2, DimC.Value * 0.15)
                rotationalVector = New Vector(0, 0, -Math.PI / 2)
                localMatrix = CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
                localMatrix = sideMountBodyMatrix * localMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                positionList = New Collection(Of Position)()
                positionList.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                positionList.Add(New Position(0, (DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                positionList.Add(New Position(0, (DimM.Value * 0.05) / 2, (DimC.Value * 0.1) / 2, False))
                positionList.Add(New Position(0, -(DimM.Value * 0.05) / 2, (DimC.Value * 0.1) / 2, False))
                positionList.Add(New Position(0, -(DimM.Value * 0.05) / 2, -(DimC.Value * 0.1) / 2, False))
                outputGeometry = New Projection3d(New LineString3d(positionList), New Vector(1, 0, 0), DimE.Value * 0.2, True)
                outputGeometry.Transform(localMatrix)
                Me.SimplePhysical.Outputs("SideMountBox2") = outputGeometry
            End If

        Catch ex As Exception
            ' Rethrows the same exception without wrapping it, so callers see the original error
            ' and stack.
            Throw
        End Try

    End Sub

#End Region

#Region "Assembly Outputs"

    ''' <summary>
    ''' Evaluates each assembly output in a fixed sequence: the datum point, then cable ports 1 to
    ''' 4, then weight and centre of gravity. The same create-or-refresh pattern is used for all
    ''' five outputs.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        Try
            ' Must come first, because every port method reads _equipment for its part number and
            ' matrix.
            _equipment = CType(Me.Occurrence, Equipment)

            ' An output the user has deleted is left alone entirely. It is not recreated,
            ' refreshed or given a new deletability flag.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' An empty output is created, which also places it. An existing output is
                ' re-placed only while the user has not taken control of its behaviour, so user
                ' edits survive re-evaluation.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not Me.IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' The output may be deleted on its own only when its behaviour is user-controlled.
                ' This is re-read after creation so that a new output gets its flag immediately.
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Each cable port block repeats the datum point pattern with its own Create and
            ' Evaluate pair.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort2.Output)
            End If

            If Not CablePort3.HasBeenDeletedByUser Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort3.Output) Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort3.Output)
            End If

            If Not CablePort4.HasBeenDeletedByUser Then
                If CablePort4.Output Is Nothing Then
                    CablePort4.Output = CreateCablePort4()
                ElseIf Not Me.IsBehaviorControlledByUser(CablePort4.Output) Then
                    EvaluateCablePort4(CablePort4.Output)
                End If
                CablePort4.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort4.Output)
            End If

            ' Called last, with the occurrence, after every output above has been created or
            ' refreshed.
            EvaluateWeightCG(Me.Occurrence)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Creates port 1 with the equipment's part number and index 1 on the equipment. It sets the
    ''' reference geometry from the output slot, then places the port through EvaluateCablePort1
    ''' before returning it, so a new port never reaches EvaluateAssembly unplaced.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim portObject As BusinessObject = port
        EvaluateCablePort1(portObject)
        Return portObject
    End Function

    ''' <summary>
    ''' Places port 1 by position and orientation. It composes the equipment's matrix with a local
    ''' transform, so the port follows the equipment wherever it is placed or rotated.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.PositionAndOrientation
        ' Port 1 sits at (-DimK, -DimL, DimB / 2), which is (-0.08255, -0.079502, 0.219075) with
        ' the defaults. This is the same x and y as ConduitCylinder2.
        Dim translationVector As Vector = New Vector(-DimK.Value, -DimL.Value, DimB.Value * 0.5)
        Dim rotationalVector As Vector = New Vector(0, Math.PI / 2, 0)
        ' The equipment matrix is on the left, so the local offset is expressed in the equipment's
        ' frame before the product is used.
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
        ' The location is the origin of the composed matrix. The normal is its X axis, so the
        ' quarter turn about Y in the local transform sets the port direction.
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates port 2 in the same way as port 1, with index 2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim portObject As BusinessObject = port
        EvaluateCablePort2(portObject)
        Return portObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.PositionAndOrientation
        ' Port 2 mirrors port 1 to z = -DimB / 2 at the same x and y.
        Dim translationVector As Vector = New Vector(-DimK.Value, -DimL.Value, -DimB.Value * 0.5)
        Dim rotationalVector As Vector = New Vector(0, Math.PI / 2, 0)
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis
    End Sub

    Private Function CreateCablePort3() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort3.Output
        Dim portObject As BusinessObject = port
        EvaluateCablePort3(portObject)
        Return portObject
    End Function

    ''' <summary>
    ''' Places port 3 by position and orientation, with the same rotation and equipment composition
    ''' as port 1.
    ''' </summary>
    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.PositionAndOrientation
        ' Port 3 has no Y offset, which puts it at the x and y of ConduitCylinder1, on the +z
        ' side.
        Dim translationVector As Vector = New Vector(-DimK.Value, 0, DimB.Value * 0.5)
        Dim rotationalVector As Vector = New Vector(0, Math.PI / 2, 0)
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis
    End Sub

    Private Function CreateCablePort4() As BusinessObject
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort4.Output
        Dim portObject As BusinessObject = port
        EvaluateCablePort4(portObject)
        Return portObject
    End Function

    Private Sub EvaluateCablePort4(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.PositionAndOrientation
        ' Port 4 mirrors port 3 to z = -DimB / 2.
        Dim translationVector As Vector = New Vector(-DimK.Value, 0, -DimB.Value * 0.5)
        Dim rotationalVector As Vector = New Vector(0, Math.PI / 2, 0)
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationVector, rotationalVector), Matrix4X4)
        port.Location = portMatrix.Origin
        port.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum shape at the origin in the reference geometry aspect along the primary
    ''' axis. It is positioned through EvaluateDatumPoint1 before being returned.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim origin As Position = New Position(0, 0, 0)
        ' The name passed here matches the assembly output name DatumPoint1.
        Dim datumShape As GenericShape = Me.CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.Primary, origin, False)
        Dim shapeObject As BusinessObject = datumShape
        EvaluateDatumPoint1(shapeObject)
        Return shapeObject
    End Function

    ''' <summary>
    ''' Places the datum shape at a fixed point relative to its parent. No input affects it, so it
    ''' stays at the equipment origin on every evaluation.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumShape As GenericShape = CType(businessObject, GenericShape)
        Dim origin As Position = New Position(0, 0, 0)
        ' The position is relative to the parent rather than global, so the datum point moves with
        ' the equipment.
        Me.SetChildPositonRelativeToParent(datumShape, origin)
    End Sub

    ''' <summary>
    ''' Returns Math.Atan of the value, in radians between -PI/2 and PI/2.
    ''' </summary>
    Private Function ArcTan(ByVal value As Double) As Double
        Return Math.Atan(value)
    End Function

#End Region
    
#Region "ICustomWeightCG Methods"

    ''' <summary>
    ''' Receives Me.Occurrence from the end of EvaluateAssembly. Its body holds only comments, so
    ''' any weight or centre of gravity is left to whatever the caller sets elsewhere.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
        '*****************************************************************
        ' This method can be used for calculating weight and center of gravity.
        ' businessObject parameter will always be equipment object.
        ' If weight and center of gravity depends on the process data in the pipe nozzles then
        ' those process data parameters should be set as input to the assembly and appropriate values should be feeded
        '*****************************************************************
    End Sub

#End Region

End Class
