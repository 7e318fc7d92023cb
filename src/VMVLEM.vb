' Builds a parametric equipment symbol from three dimension inputs. ConstructOutputs turns
' DimHeadDia, DimHousDia and DimLDep into named solids of the Physical aspect. Each solid is made
' by SymbolGeometryHelper or as a Ruled3d, then moved by a matrix from GetTransformationMatrix,
' which turns a translation and three Euler angles into a 4x4 transform. The pieces are stepped
' along negative Z at fractions of DimLDep, with two tabs on opposite sides of the head.
' EvaluateAssembly then creates or refreshes a datum point and a cable port, and it must store the
' occurrence in _equipment first, because the port methods read its part number and matrix.
Option Explicit On

Imports System.Collections.ObjectModel
Imports System.Math
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

<VariableOutputs>
<CacheOption(CType(4, CacheOptionType))> _
<SymbolVersion("1.0.0.0")> _
Public Class VMVLEM : Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Each input's last attribute argument is its default value. The worked numbers below use
    ''' these defaults: DimLDep L = 0.352298, DimHeadDia H = 0.29337 and DimHousDia D = 0.255778.
    ''' </summary>
    <InputDouble(2, "DimHousDia", "Housing Diameter", 0.255778)> Public DimHousDia As InputDouble
    <InputDouble(3, "DimHeadDia", "Head Diameter", 0.29337)> Public DimHeadDia As InputDouble
    <InputDouble(4, "DimLDep", "LED Depth", 0.352298)> Public DimLDep As InputDouble

    ''' <summary>
    ''' These two outputs are not built in ConstructOutputs. EvaluateAssembly creates them through a
    ''' Create/Evaluate method pair and later re-evaluates them through the Evaluate method alone.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' Receives Cone1, Cone2, Cylinder1 to Cylinder5, LED, Mount1 and Mount2 from ConstructOutputs.
    ''' A cylinder is left out when its depth guard fails.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", CType(1, AspectID))> Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Set at the start of EvaluateAssembly and read by CreateCablePort1 and EvaluateCablePort1.
    ''' Calling those methods before EvaluateAssembly has assigned it would dereference Nothing.
    ''' </summary>
    Private _equipment As Equipment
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
        ''' Loads the values of the given PipePortDef object into the PipingPort
        ''' object.
        ''' </summary>
        ''' <param name="pipePortDef">A ReferenceData.Middle.PipePortDef object
        ''' to be read by this method.</param>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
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
                FlangeProjection = 0.0
                SeatingDepth = 0.0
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
            TerminationClass = CLng(pipePortDef.TerminationClass)
            TerminationSubClass = pipePortDef.TerminationSubClass
            WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback
        End Sub
    End Class

    ''' <summary>
    ''' Converts the Euler angles to a quaternion using half angles, then expands it into a rotation
    ''' with the translation appended. The function is declared without As, so it returns Object;
    ''' callers assign it to Matrix4X4 variables or convert it with CType.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim sx, sy, sz, cx, cy, cz As Double
        Dim x, y, z, w As Double
        Dim matrix As Matrix4X4
        sy = Sin(eulerAngles.Y / 2)
        cy = Cos(eulerAngles.Y / 2)
        sz = Sin(eulerAngles.Z / 2)
        cz = Cos(eulerAngles.Z / 2)
        sx = Sin(eulerAngles.X / 2)
        cx = Cos(eulerAngles.X / 2)
        ' The step order matters. w and x hold partial products. z still needs the old cz, and the
        ' new cz still needs the old cy, so cy is overwritten last. At the end y, z, cz and cy are
        ' the quaternion's x, y, z and w. With all angles zero this gives (w 1, x 0, y 0, z 0),
        ' which is the identity rotation.
        w = (cy * cz)
        x = (sy * sz)
        y = ((sx * w) - (cx * x))
        z = ((cx * sy * cz) + (sx * cy * sz))
        cz = ((cx * cy * sz) - (sx * sy * cz))
        cy = ((cx * w) + (sx * x))
        matrix = New Matrix4X4()
        ' Standard quaternion-to-rotation terms. For angles (0, π/2, 0) the quaternion is w = y =
        ' 0.7071. That makes entries 0–2 (0,0,−1), entries 4–6 (0,1,0) and entries 8–10 (1,0,0), a
        ' quarter turn about Y.
        matrix.SetIndexValue(0, ((cy * cy) + (y * y) - (z * z) - (cz * cz)))
        matrix.SetIndexValue(1, ((2 * y * z) + (2 * cy * cz)))
        matrix.SetIndexValue(2, ((2 * y * cz) - (2 * cy * z)))
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, ((2 * y * z) - (2 * cy * cz)))
        matrix.SetIndexValue(5, ((cy * cy) - (y * y) + (z * z) - (cz * cz)))
        matrix.SetIndexValue(6, ((2 * z * cz) + (2 * cy * y)))
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, ((2 * y * cz) + (2 * cy * z)))
        matrix.SetIndexValue(9, ((2 * z * cz) - (2 * cy * y)))
        matrix.SetIndexValue(10, ((cy * cy) - (y * y) - (z * z) + (cz * cz)))
        matrix.SetIndexValue(11, 0)
        ' The translation is stored as given and is not rotated. Entries 3, 7 and 11 stay zero,
        ' and entry 15 is 1.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)
        Return matrix
    End Function

    Protected Overrides Sub ConstructOutputs()
        Try
            ' Half the tab width in the tabs' local X. Both mount rectangles span ±0.0127, which
            ' is 0.0254 across.
            Const halfWidth As Double = 0.0127
            Dim helper As SymbolGeometryHelper = New SymbolGeometryHelper()
            Dim offsetMatrix As Matrix4X4 = New Matrix4X4()
            Dim orientMatrix As Matrix4X4 = New Matrix4X4()
            Dim translation As Vector
            Dim eulerAngles As Vector
            Dim positions As Collection(Of Position)
            Dim positions2 As System.Collections.Generic.List(Of Position)
            Dim geometry As Geometry3d
            Dim tempcontrolpoint As ControlPoint
            Dim rim As BusinessObject
            Dim Horizontalpositions As Collection(Of Position)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)

            ' With zero translation and zero angles this is an identity transform. The later
            ' products orientMatrix * offsetMatrix therefore keep each piece's own placement.
            orientMatrix = GetTransformationMatrix(translation, eulerAngles)

            'Cone
            Dim pitch As Boolean = True
            ' Cone1 sits at z = −0.05·L, which is −0.0176 with the defaults. The Y quarter turn
            ' sends the local X axis to (0,0,−1), so every piece below runs along negative Z.
            translation = New Vector(0, 0, -DimLDep.Value * 0.05)
            eulerAngles = New Vector(0, Math.PI / 2, 0)

            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            ' Every piece repeats the same steps: build offsetMatrix, prefix orientMatrix, reset
            ' the helper's active matrix, create the primitive from sizes only, then Transform it.
            ' Position and direction therefore come from offsetMatrix.
            offsetMatrix = orientMatrix * offsetMatrix
            helper.SetActiveMatrix(New Matrix4X4())
            ' The two end radii are 0.9·H/2 and H/2, which are 0.1320 and 0.1467 with the
            ' defaults. The length is 0.1·L = 0.0352.
            geometry = helper.CreateEccentricCone(OccurrenceConnection, DimHeadDia.Value * 0.9 / 2, DimHeadDia.Value / 2, DimLDep.Value * 0.1, 0)
            geometry.Transform(offsetMatrix)
            SimplePhysical.Outputs("Cone1") = geometry

            'Cone
            pitch = True
            ' Cone2 sits at z = −0.35·L = −0.1233. It narrows from H/2 = 0.1467 to 0.85·H/2 =
            ' 0.1247 over 0.0352.
            translation = New Vector(0, 0, -DimLDep.Value * 0.35)
            eulerAngles = New Vector(0, Math.PI / 2, 0)

            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            offsetMatrix = orientMatrix * offsetMatrix
            helper.SetActiveMatrix(New Matrix4X4())
            geometry = helper.CreateEccentricCone(OccurrenceConnection, DimHeadDia.Value / 2, DimHeadDia.Value * 0.85 / 2, DimLDep.Value * 0.1, 0)
            geometry.Transform(offsetMatrix)
            SimplePhysical.Outputs("Cone2") = geometry

            'Housing
            If DimLDep.Value * 0.05 > 0 Then
                translation = New Vector(0, 0, 0)
                eulerAngles = New Vector(0, Math.PI / 2, 0)

                offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
                offsetMatrix = orientMatrix * offsetMatrix
                helper.SetActiveMatrix(New Matrix4X4())
                ' Cylinder1 sits at the origin with radius 0.9·H/2 = 0.1320, matching Cone1's
                ' smaller end. Its length is 0.05·L = 0.0176.
                geometry = helper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.9 / 2, DimLDep.Value * 0.05)
                geometry.Transform(offsetMatrix)
                SimplePhysical.Outputs("Cylinder1") = geometry
            End If

            If DimLDep.Value * 0.2 > 0 Then
                ' Cylinder2 sits at z = −0.15·L = −0.0528, with radius H/2 = 0.1467 and length
                ' 0.2·L = 0.0705.
                translation = New Vector(0, 0, -DimLDep.Value * 0.15)
                eulerAngles = New Vector(0, Math.PI / 2, 0)

                offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
                offsetMatrix = orientMatrix * offsetMatrix
                helper.SetActiveMatrix(New Matrix4X4())
                geometry = helper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, DimLDep.Value * 0.2)
                geometry.Transform(offsetMatrix)
                SimplePhysical.Outputs("Cylinder2") = geometry
            End If

            If DimLDep.Value * 0.15 > 0 Then
                ' Cylinder3 sits at z = −0.45·L = −0.1585, with radius 0.85·H/2 = 0.1247, the same
                ' as Cone2's smaller end, and length 0.15·L = 0.0528.
                translation = New Vector(0, 0, -DimLDep.Value * 0.45)
                eulerAngles = New Vector(0, Math.PI / 2, 0)

                offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
                offsetMatrix = orientMatrix * offsetMatrix
                helper.SetActiveMatrix(New Matrix4X4())
                geometry = helper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.85 / 2, DimLDep.Value * 0.15)
                geometry.Transform(offsetMatrix)
                SimplePhysical.Outputs("Cylinder3") = geometry
            End If

            If DimLDep.Value * 0.1 > 0 Then
                translation = New Vector(0, 0, -DimLDep.Value * 0.6)
                eulerAngles = New Vector(0, Math.PI / 2, 0)

                offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
                offsetMatrix = orientMatrix * offsetMatrix
                helper.SetActiveMatrix(New Matrix4X4())
                ' From here on the radii come from DimHousDia instead of DimHeadDia. Cylinder4
                ' sits at z = −0.6·L = −0.2114, with radius 0.7·D/2 = 0.0895 and length 0.0352.
                geometry = helper.CreateCylinder(OccurrenceConnection, DimHousDia.Value * 0.7 / 2, DimLDep.Value * 0.1)
                geometry.Transform(offsetMatrix)
                SimplePhysical.Outputs("Cylinder4") = geometry
            End If


            If DimLDep.Value * 0.2 > 0 Then
                translation = New Vector(0, 0, -DimLDep.Value * 0.7)
                eulerAngles = New Vector(0, Math.PI / 2, 0)

                offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
                offsetMatrix = orientMatrix * offsetMatrix
                helper.SetActiveMatrix(New Matrix4X4())
                ' Cylinder5 sits at z = −0.7·L = −0.2466, with radius D/2 = 0.1279 and length
                ' 0.2·L = 0.0705.
                geometry = helper.CreateCylinder(OccurrenceConnection, DimHousDia.Value / 2, DimLDep.Value * 0.2)
                geometry.Transform(offsetMatrix)
                SimplePhysical.Outputs("Cylinder5") = geometry
            End If



            'LED
            pitch = True
            ' The dish sits at z = −0.9·L = −0.3171, the deepest station of the stack.
            translation = New Vector(0, 0, -DimLDep.Value * 0.9)
            eulerAngles = New Vector(0, Math.PI / 2, 0)

            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            offsetMatrix = orientMatrix * offsetMatrix
            helper.SetActiveMatrix(New Matrix4X4())

            ' The dish radius 0.7·D/2 = 0.0895 matches Cylinder4. Both of the other sizes are
            ' 0.1·L = 0.0352.
            geometry = helper.CreateEllipticalDish(OccurrenceConnection, DimHousDia.Value * 0.7 / 2, DimLDep.Value * 0.1, DimLDep.Value * 0.1)
            geometry.Transform(offsetMatrix)
            SimplePhysical.Outputs("LED") = geometry

            pitch = True
            ' Mount1 is placed at x = −H/2 + 0.05·H = −0.1320, just inside the head radius, and z
            ' = −0.025·L = −0.0088. The angles (0, π, 0) give the quaternion y = 1, a half turn
            ' about Y that negates X and Z.
            translation = New Vector(-DimHeadDia.Value / 2 + DimHeadDia.Value * 0.05, 0, -DimLDep.Value * 0.05 / 2)
            eulerAngles = New Vector(0, Math.PI, 0)

            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            offsetMatrix = orientMatrix * offsetMatrix
            helper.SetActiveMatrix(New Matrix4X4())

            ' A closed rectangle, with its first point repeated last, raised to z = 0.05·H =
            ' 0.0147. It runs in Y from −0.025·L to 0.005·L, which is −0.0088 to 0.0018 with the
            ' defaults.
            Horizontalpositions = New Collection(Of Position)
            Horizontalpositions.Add(New Position(halfWidth, -(DimLDep.Value * 0.05) / 2 + 0, DimHeadDia.Value * 0.05))
            Horizontalpositions.Add(New Position(-halfWidth, -(DimLDep.Value * 0.05) / 2 + 0, DimHeadDia.Value * 0.05))
            Horizontalpositions.Add(New Position(-halfWidth, DimLDep.Value * 0.03 - DimLDep.Value * 0.05 / 2 + 0, DimHeadDia.Value * 0.05))
            Horizontalpositions.Add(New Position(halfWidth, DimLDep.Value * 0.03 - DimLDep.Value * 0.05 / 2 + 0, DimHeadDia.Value * 0.05))
            Horizontalpositions.Add(New Position(halfWidth, -(DimLDep.Value * 0.05) / 2 + 0, DimHeadDia.Value * 0.05))

            ' The base rectangle at z = 0 is taller. It runs from −0.025·L to +0.025·L, which is
            ' ±0.0088.
            positions = New Collection(Of Position)
            positions.Add(New Position(halfWidth, -(DimLDep.Value * 0.05) / 2, 0))
            positions.Add(New Position(-halfWidth, -(DimLDep.Value * 0.05) / 2, 0))
            positions.Add(New Position(-halfWidth, DimLDep.Value * 0.05 / 2, 0))
            positions.Add(New Position(halfWidth, DimLDep.Value * 0.05 / 2, 0))
            positions.Add(New Position(halfWidth, -(DimLDep.Value * 0.05) / 2, 0))


            ' The ruled surface spans the base rectangle and the raised, shorter rectangle. The
            ' result is a tab whose Y extent drops from 0.05·L to 0.03·L over a rise of 0.05·H.
            geometry = New Ruled3d(New LineString3d(Horizontalpositions), New LineString3d(positions), True)

            ' The fixed matrix's rotation part only permutes the three axes cyclically. It
            ' reorients the tab before offsetMatrix places it.
            geometry.Transform(offsetMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("Mount1") = geometry

            pitch = True
            ' Mount2 mirrors Mount1 at x = +0.1320. The angles (0, π, π) give the quaternion x =
            ' −1, a half turn about X. That equals Mount1's half turn about Y followed by a half
            ' turn about Z.
            translation = New Vector(DimHeadDia.Value / 2 - DimHeadDia.Value * 0.05, 0, -DimLDep.Value * 0.05 / 2)
            eulerAngles = New Vector(0, Math.PI, Math.PI)

            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            offsetMatrix = orientMatrix * offsetMatrix
            helper.SetActiveMatrix(New Matrix4X4())

            Horizontalpositions = New Collection(Of Position)
            ' These point lists are identical to Mount1's. Only the placement matrix differs.
            Horizontalpositions.Add(New Position(halfWidth, -(DimLDep.Value * 0.05) / 2 + 0, DimHeadDia.Value * 0.05))
            Horizontalpositions.Add(New Position(-halfWidth, -(DimLDep.Value * 0.05) / 2 + 0, DimHeadDia.Value * 0.05))
            Horizontalpositions.Add(New Position(-halfWidth, DimLDep.Value * 0.03 - DimLDep.Value * 0.05 / 2 + 0, DimHeadDia.Value * 0.05))
            Horizontalpositions.Add(New Position(halfWidth, DimLDep.Value * 0.03 - DimLDep.Value * 0.05 / 2 + 0, DimHeadDia.Value * 0.05))
            Horizontalpositions.Add(New Position(halfWidth, -(DimLDep.Value * 0.05) / 2 + 0, DimHeadDia.Value * 0.05))

            positions = New Collection(Of Position)
            positions.Add(New Position(halfWidth, -(DimLDep.Value * 0.05) / 2, 0))
            positions.Add(New Position(-halfWidth, -(DimLDep.Value * 0.05) / 2, 0))
            positions.Add(New Position(-halfWidth, DimLDep.Value * 0.05 / 2, 0))
            positions.Add(New Position(halfWidth, DimLDep.Value * 0.05 / 2, 0))
            positions.Add(New Position(halfWidth, -(DimLDep.Value * 0.05) / 2, 0))


            geometry = New Ruled3d(New LineString3d(Horizontalpositions), New LineString3d(positions), True)

            geometry.Transform(offsetMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("Mount2") = geometry

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)

            orientMatrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)

            orientMatrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)

            orientMatrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)

            orientMatrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)

            orientMatrix = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)

            orientMatrix = GetTransformationMatrix(translation, eulerAngles)

        Catch ex As Exception
            ' Rethrows the exception unchanged with its original stack trace. Nothing is undone,
            ' so outputs assigned before the failure stay assigned.
            Throw
        End Try
    End Sub

    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must run before the port calls below, which read _equipment.
            _equipment = CType(Occurrence, Equipment)

            ' Re-create or re-evaluate the outputs depending on the
            ' state of the outputs.

            If Not DatumPoint1.HasBeenDeletedByUser Then

                ' Each output follows the same cycle. It is skipped if the user deleted it,
                ' created if it does not exist yet, and otherwise re-evaluated unless the user has
                ' taken control of its behaviour.
                If (DatumPoint1.Output Is Nothing) Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If

                ' The output can be deleted on its own only while the user controls it. A freshly
                ' created output gets whatever IsBehaviorControlledByUser reports for it.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            If Not CablePort1.HasBeenDeletedByUser Then

                If (CablePort1.Output Is Nothing) Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If

                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' Runs after both outputs are settled and receives the occurrence itself.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function CreateCablePort1() As BusinessObject
        ' Uses the equipment's part number, so _equipment must already be set.
        Dim port As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim cablePortCreated As BusinessObject = port
        ' The new port is placed before it is returned and stored as CablePort1.Output.
        EvaluateCablePort1(cablePortCreated)
        Return cablePortCreated
    End Function
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        ' Reapplied on every evaluation, not only at creation.
        port.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
        Dim translation As Vector = New Vector(0, 0, 0)
        Dim eulerAngles As Vector = New Vector(0, Math.PI / 2, 0)

        ' The translation is zero, so the rotation adds no offset of its own. The quarter turn
        ' about Y sends the local X axis to (0,0,−1) before the equipment matrix is combined with
        ' it.
        Dim matrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        port.Location = matrix.Origin
        ' The port faces along the combined X axis, which is the direction the body's pieces are
        ' stepped along.
        port.NormalVector = matrix.XAxis
    End Sub

    Private Function CreateDatumPoint1() As BusinessObject
        Dim originPosition As Position = New Position(0, 0, 0) 'CenterLocation Origin
        ' The origin position is later overridden by EvaluateDatumPoint1, which runs straight
        ' after creation.
        Dim datumShape As GenericShape = MyBase.CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), originPosition, False)
        Dim datumCreated As BusinessObject = datumShape
        EvaluateDatumPoint1(datumCreated)
        Return datumCreated
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumShape As GenericShape = CType(businessObject, GenericShape)
        Dim originPosition As Position = New Position(0, 0, 0) ' center Location
        ' Resets the datum point to the parent's origin on each evaluation. It therefore stays
        ' there unless the user controls it, in which case EvaluateAssembly skips this call.
        SetChildPositonRelativeToParent(datumShape, originPosition)
    End Sub

    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function ' ArcTan

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
End Class
