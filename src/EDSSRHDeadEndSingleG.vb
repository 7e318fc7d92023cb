' Builds the physical 3D symbol of an enclosure-shaped part from catalog dimension inputs: a box
' body, a hub cylinder, two bolts, two mounting tabs and a surface cover made of boxes, a wedge
' and a trapezoid. ConstructOutputs builds each solid from an extruded profile or a
' SymbolGeometryHelper primitive, then moves it with a matrix that GetTransformationMatrix derives
' from a translation and Euler angles through a quaternion. EvaluateAssembly runs separately. It
' first stores the occurrence in _equipment, because the cable port code reads that field for the
' part number and the placement matrix. It then creates or re-evaluates the datum point and the
' cable port unless the user has deleted them or taken control of them.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' Two roles meet in this class: ConstructOutputs fills the Physical aspect with named solids, and
''' EvaluateAssembly maintains the datum point and cable port outputs. It also implements
''' ICustomWeightCG through EvaluateWeightCG.
''' </summary>
<CacheOption(CacheOptionType.Cacheable), VariableOutputs(), SymbolVersion("1.0.0.0")> Public Class EDSSRHDeadEndSingleG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

#Region "Private Fields"
    ''' <summary>
    ''' Assigned at the start of EvaluateAssembly. CreateCablePort1 and EvaluateCablePort1 read it,
    ''' so they must only run after that assignment.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment
#End Region

#Region "Part Inputs"
    ''' <summary>
    ''' The number in each input attribute fixes the input's position in order, and the last
    ''' argument of each InputDouble is its default value.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble
    ''' <summary>
    ''' The body box takes its depth from DimInDep and is pushed back by DimDep minus DimInDep, so
    ''' these two inputs work together: with the defaults the offset is 0.0777875 - 0.0682625 =
    ''' 0.009525.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)> Public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> Public DimHubD As InputDouble
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> Public DimHubDist As InputDouble
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)> Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0555625)> Public DimSThk As InputDouble
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)> Public DimWid As InputDouble

#End Region

#Region "Outputs"

    ''' <summary>
    ''' These two outputs are not drawn in ConstructOutputs; EvaluateAssembly creates them on first
    ''' evaluation and refreshes them afterwards.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Prohibited)> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Hidden)> Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' ConstructOutputs stores every solid here under a fixed name such as "BodyBox1". A solid
    ''' whose size condition fails is simply not added.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", Ingr.SP3D.Common.Middle.AspectID.Physical)> Public SimplePhysical As Ingr.SP3D.Common.Middle.AspectDefinition
#End Region

    ''' <summary>
    ''' Copies a ReferenceData PipePortDef into plain fields, one field for each property of the
    ''' definition, with NPD split into size and units.
    ''' </summary>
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

        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' If socket weld is not port geometry, set the FlangeProjection to 0, and set SeatingDepth to 0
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

    ''' <summary>Gets the transformation matrix for the specified translation and Euler angles.</summary>
    ''' <param name="translation">The translation from the Origin to the local Coordinate System.</param>
    ''' <param name="eulerAngles">The euler angles from the X, Y, and Z axes.</param>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object

        ' Each Euler angle is halved for a quaternion: Y becomes phi, Z becomes theta and X
        ' becomes psi. q5 is the scalar part and q2, q3 and q4 are the vector part of the combined
        ' rotation; q0 and q1 are shared partial products.
        Dim sinPhi As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosPhi As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinTheta As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosTheta As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinPsi As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosPsi As Double = Math.Cos(eulerAngles.X / 2)
        Dim q0 As Double = cosPhi * cosTheta
        Dim q1 As Double = sinPhi * sinTheta
        Dim q2 As Double = (sinPsi * q0) - (cosPsi * q1)
        Dim q3 As Double = (cosPsi * sinPhi * cosTheta) + (sinPsi * cosPhi * sinTheta)
        Dim q4 As Double = (cosPsi * cosPhi * sinTheta) - (sinPsi * sinPhi * cosTheta)
        Dim q5 As Double = (cosPsi * q0) + (sinPsi * q1)
        Dim matrix As New Matrix4X4

        ' Elements 0 to 10 hold the rotation built from the unit quaternion, elements 3, 7 and 11
        ' are zero, and elements 12 to 14 hold the translation, so a point is rotated and then
        ' shifted. Example with angles (0, π, 0): phi is π/2, which gives q3 = 1 and the others 0.
        ' That makes elements 0, 5 and 10 equal -1, 1 and -1, a half turn about Y that flips X and
        ' Z.
        matrix.SetIndexValue(0, ((q5 * q5) + (q2 * q2) - (q3 * q3) - (q4 * q4)))
        matrix.SetIndexValue(1, (2 * q2 * q3) + (2 * q5 * q4))
        matrix.SetIndexValue(2, (2 * q2 * q4) - (2 * q5 * q3))
        matrix.SetIndexValue(3, 0.0)
        matrix.SetIndexValue(4, (2 * q2 * q3) - (2 * q5 * q4))
        matrix.SetIndexValue(5, (q5 * q5) - (q2 * q2) + (q3 * q3) - (q4 * q4))
        matrix.SetIndexValue(6, (2 * q3 * q4) + (2 * q5 * q2))
        matrix.SetIndexValue(7, 0.0)
        matrix.SetIndexValue(8, (2 * q2 * q4) + (2 * q5 * q3))
        matrix.SetIndexValue(9, (2 * q3 * q4) - (2 * q5 * q2))
        matrix.SetIndexValue(10, (q5 * q5) - (q2 * q2) - (q3 * q3) + (q4 * q4))
        matrix.SetIndexValue(11, 0.0)
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1.0)

        Return matrix
    End Function

    ''' <summary>
    ''' Every solid is built in local coordinates: a profile is drawn in the YZ plane and extruded
    ''' along +X, or a helper primitive is used. It is then moved by its own matrix. The blocks do
    ''' not depend on each other except through the shared identity matrices.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim symbolGeometryHelper As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            Dim translation, eulerAngles As Vector
            Dim shapeMatrix, currentMatrix, zeroMatrix As New Matrix4X4

            ' VB evaluates the comparisons before Not, so the test reads Not ((x > 0) = False),
            ' which is just x > 0. Here x simplifies to DimInDep. The same pattern guards each
            ' later block on the size that shape extrudes by.
            If Not (DimDep.Value - (DimDep.Value - DimInDep.Value)) > 0 = False Then
                translation = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

                ' Each shape block resets the helper's active matrix to a fresh Matrix4X4 before
                ' building. Placement comes only from the Transform call that follows.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim vertices As New System.Collections.ObjectModel.Collection(Of Position)

                vertices.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                vertices.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                vertices.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                vertices.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                vertices.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                Dim BodyBox1 As Geometry3d

                ' The rectangle is DimWid by DimLen and is extruded DimInDep along +X. The half
                ' turn about Y sends it toward -X, and the translation then shifts it. With the
                ' defaults the body spans x from -0.0777875 to -0.009525, so its back face sits at
                ' -DimDep.
                BodyBox1 = New Projection3d(New LineString3d(vertices), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                BodyBox1.Transform(shapeMatrix)

                Me.SimplePhysical.Outputs("BodyBox1") = BodyBox1

            End If

            ' The hub is placed at z = DimLen/2 and rotated a quarter turn about Y. Its radius is
            ' 1.25 * DimHubD / 2 and its length is DimLen + DimHubH: with the defaults, 0.0079375
            ' and 0.15001875.
            If Not (DimLen.Value + DimHubH.Value > 0) = False Then
                translation = New Vector(-DimHubDist.Value, 0, DimLen.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim HubCylinder1 As Geometry3d

                HubCylinder1 = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, 1.25 * DimHubD.Value / 2, DimLen.Value + DimHubH.Value)
                HubCylinder1.Transform(shapeMatrix)

                Me.SimplePhysical.Outputs("HubCylinder1") = HubCylinder1

            End If

            ' Zero translation and zero angles give q5 = 1 and the rest 0, which is the
            ' identity. The "currentMatrix * shapeMatrix" products below therefore leave each
            ' placement unchanged.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            currentMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            ' Both bolts share radius DimBoltDia/2 and length DimMThk. They are set at diagonally
            ' opposite points (0, ±DimBoltH, ±DimBoltV/2), which with the defaults are (0,
            ' 0.0333375, 0.0746125) and its negative.
            If Not (DimMThk.Value > 0) = False Then
                translation = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

                shapeMatrix = currentMatrix * shapeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim Bolt1 As Geometry3d

                Bolt1 = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                Bolt1.Transform(shapeMatrix)

                Me.SimplePhysical.Outputs("Bolt1") = Bolt1

            End If

            If Not (DimMThk.Value > 0) = False Then
                translation = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

                shapeMatrix = currentMatrix * shapeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim Bolt2 As Geometry3d

                Bolt2 = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                Bolt2.Transform(shapeMatrix)

                Me.SimplePhysical.Outputs("Bolt2") = Bolt2

            End If

            ' This mounting tab is DimSW/4 wide and DimMThk thick, and it is extruded 1.25 *
            ' DimHubH. A quarter turn about Y maps local X to -Z, so from z = DimLen/2 + DimHubH
            ' it extends back toward the body. Its centre y is 3 * DimSW / 8, which is 0.0333375
            ' with the defaults.
            If Not (1.25 * DimHubH.Value > 0) = False Then
                translation = New Vector(-DimMThk.Value / 2, -DimSW.Value / 8 + DimSW.Value * 0.5, DimLen.Value / 2 + DimHubH.Value)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

                shapeMatrix = currentMatrix * shapeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim vertices As New System.Collections.ObjectModel.Collection(Of Position)

                vertices.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))
                vertices.Add(New Position(0, DimSW.Value / 4 / 2, -DimMThk.Value / 2, False))
                vertices.Add(New Position(0, DimSW.Value / 4 / 2, DimMThk.Value / 2, False))
                vertices.Add(New Position(0, -(DimSW.Value / 4) / 2, DimMThk.Value / 2, False))
                vertices.Add(New Position(0, -(DimSW.Value / 4) / 2, -DimMThk.Value / 2, False))
                Dim MountBox1 As Geometry3d

                MountBox1 = New Projection3d(New LineString3d(vertices), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), 1.25 * DimHubH.Value, True)
                MountBox1.Transform(shapeMatrix)

                Me.SimplePhysical.Outputs("MountBox1") = MountBox1

            End If

            ' This tab mirrors the first. The angle of -π/2 about Y maps local X to +Z, so from z
            ' = -DimLen/2 - DimHubH it extends toward the body. Its width is DimSW/2 + 1.25 *
            ' DimHubD / 2, which is 0.0523875 with the defaults.
            If Not (1.25 * DimHubH.Value > 0) = False Then
                translation = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + 1.25 * DimHubD.Value / 4, -DimLen.Value / 2 - DimHubH.Value)
                eulerAngles = New Vector(0, -Math.PI / 2, 0)
                shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

                shapeMatrix = currentMatrix * shapeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim vertices As New System.Collections.ObjectModel.Collection(Of Position)

                vertices.Add(New Position(0, -(DimSW.Value / 2 + 1.25 * DimHubD.Value / 2) / 2, -DimMThk.Value / 2, False))
                vertices.Add(New Position(0, (DimSW.Value / 2 + 1.25 * DimHubD.Value / 2) / 2, -DimMThk.Value / 2, False))
                vertices.Add(New Position(0, (DimSW.Value / 2 + 1.25 * DimHubD.Value / 2) / 2, DimMThk.Value / 2, False))
                vertices.Add(New Position(0, -(DimSW.Value / 2 + 1.25 * DimHubD.Value / 2) / 2, DimMThk.Value / 2, False))
                vertices.Add(New Position(0, -(DimSW.Value / 2 + 1.25 * DimHubD.Value / 2) / 2, -DimMThk.Value / 2, False))
                Dim MountBox2 As Geometry3d

                MountBox2 = New Projection3d(New LineString3d(vertices), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), 1.25 * DimHubH.Value, True)
                MountBox2.Transform(shapeMatrix)

                Me.SimplePhysical.Outputs("MountBox2") = MountBox2

            End If

            ' This is a second identity matrix built the same way; the cover parts below are
            ' combined with it.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            zeroMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            ' The wedge is extruded 0.2 * DimSW. A quarter turn about Z maps local X to +Y and
            ' local Y to -X, so the wedge covers y from -0.5 to -0.3 * DimSW and x from -DimDep -
            ' 0.8 * DimSThk to -DimDep - DimSThk. This meets the outer face of SurfaceCoverBox2.
            If Not (0.2 * DimSW.Value > 0) = False Then
                translation = New Vector(-DimDep.Value - 0.8 * DimSThk.Value, -DimSW.Value * 0.5, -DimLen.Value * 0.7 / 2)
                eulerAngles = New Vector(0, 0, Math.PI / 2)
                shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

                shapeMatrix = zeroMatrix * shapeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim vertices As New System.Collections.ObjectModel.Collection(Of Position)

                ' The profile is a closed triangle: the first point is repeated at the end. The
                ' middle point's height is 0.2 * DimSThk times the sine of about π/4, roughly
                ' 0.707 of its width, and the far point lies 0.35 * DimLen along the profile's own
                ' Z.
                vertices.Add(New Position(0, 0, 0))
                vertices.Add(New Position(0, 0.2 * DimSThk.Value, Math.Sin(0.7853981633974485) * (0.2 * DimSThk.Value)))
                vertices.Add(New Position(0, 0, DimLen.Value * 0.7 / 2))
                vertices.Add(New Position(0, 0, 0))
                Dim ExtrudedSolid1 As Geometry3d

                ExtrudedSolid1 = New Projection3d(New LineString3d(vertices), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), 0.2 * DimSW.Value, True)
                ExtrudedSolid1.Transform(shapeMatrix)

                Me.SimplePhysical.Outputs("ExtrudedSolid1") = ExtrudedSolid1

            End If

            ' The cover plate is DimSW by DimLen and is extruded 0.25 * DimSThk. The half turn
            ' sends it toward -X from x = -DimDep, so it lies directly against the back face of
            ' the body box.
            If Not (0.25 * DimSThk.Value > 0) = False Then
                translation = New Vector(-DimDep.Value, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

                shapeMatrix = zeroMatrix * shapeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim vertices As New System.Collections.ObjectModel.Collection(Of Position)

                vertices.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                vertices.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                vertices.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                vertices.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                vertices.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                Dim SurfaceCoverBox1 As Geometry3d

                SurfaceCoverBox1 = New Projection3d(New LineString3d(vertices), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), 0.25 * DimSThk.Value, True)
                SurfaceCoverBox1.Transform(shapeMatrix)

                Me.SimplePhysical.Outputs("SurfaceCoverBox1") = SurfaceCoverBox1

            End If

            ' This strip is 0.2 * DimSW by 0.7 * DimLen and is centred at y = 0.1 * DimSW - 0.5 *
            ' DimSW = -0.4 * DimSW. It extends 0.55 * DimSThk outward from the cover plate's outer
            ' face, ending at x = -DimDep - 0.8 * DimSThk.
            If Not (0.55 * DimSThk.Value > 0) = False Then
                translation = New Vector(-DimDep.Value - 0.25 * DimSThk.Value, 0.2 * DimSW.Value / 2 - DimSW.Value * 0.5, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

                shapeMatrix = zeroMatrix * shapeMatrix
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim vertices As New System.Collections.ObjectModel.Collection(Of Position)

                vertices.Add(New Position(0, -(0.2 * DimSW.Value) / 2, -(0.7 * DimLen.Value) / 2, False))
                vertices.Add(New Position(0, 0.2 * DimSW.Value / 2, -(0.7 * DimLen.Value) / 2, False))
                vertices.Add(New Position(0, 0.2 * DimSW.Value / 2, 0.7 * DimLen.Value / 2, False))
                vertices.Add(New Position(0, -(0.2 * DimSW.Value) / 2, 0.7 * DimLen.Value / 2, False))
                vertices.Add(New Position(0, -(0.2 * DimSW.Value) / 2, -(0.7 * DimLen.Value) / 2, False))
                Dim SurfaceCoverBox2 As Geometry3d

                SurfaceCoverBox2 = New Projection3d(New LineString3d(vertices), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), 0.55 * DimSThk.Value, True)
                SurfaceCoverBox2.Transform(shapeMatrix)

                Me.SimplePhysical.Outputs("SurfaceCoverBox2") = SurfaceCoverBox2

            End If

            Dim SurfaceCoverPrism1 As Geometry3d
            Dim HalfCone1 As Boolean = True

            ' Unlike the other shapes, the trapezoid has no size test and is always added to the
            ' Physical aspect.
            translation = New Vector(-DimDep.Value - 0.25 * DimSThk.Value, 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            shapeMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            shapeMatrix = zeroMatrix * shapeMatrix
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            ' The trapezoid's base is 0.6 * DimSW by 0.75 * DimLen, its top is 0.5 * DimSW by 0.7
            ' * DimLen, and its height is 0.55 * DimSThk, the same thickness as SurfaceCoverBox2.
            SurfaceCoverPrism1 = symbolGeometryHelper.CreateTrapezoid(MyBase.OccurrenceConnection, 0.6 * DimSW.Value, 0.75 * DimLen.Value, 0.5 * DimSW.Value, 0.7 * DimLen.Value, 0.55 * DimSThk.Value, True)
            ' The fixed matrix only permutes axes: its rows send X to Y, Y to Z and Z to X. This
            ' reorients the helper's trapezoid so that its height lies along the same axis as the
            ' other cover parts.
            SurfaceCoverPrism1.Transform(shapeMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            Me.SimplePhysical.Outputs("SurfaceCoverPrism1") = SurfaceCoverPrism1


            ' Each pair below rebuilds the identity from zero translation and zero angles, as the
            ' earlier resets did.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            currentMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            zeroMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            currentMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            zeroMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            currentMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            zeroMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            currentMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            zeroMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            currentMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            zeroMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            currentMatrix = Me.GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            zeroMatrix = Me.GetTransformationMatrix(translation, eulerAngles)


        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace. Any solids assigned to
            ' SimplePhysical.Outputs before the failure have already been stored.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Calculates Datum Point output 1
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            '' Set equipment variable
            _equipment = DirectCast(MyBase.Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            ' The same pattern is used for each output. An output the user deleted is left alone.
            ' A missing output is created. An existing one is recomputed only while the user has
            ' not taken control of it. CanDeleteIndependently then follows whether the user
            ' controls it.
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                If Me.DatumPoint1.Output Is Nothing Then
                    Me.DatumPoint1.Output = Me.CreateDatumPoint1()
                ElseIf Not Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                    Me.EvaluateDatumPoint1(Me.DatumPoint1.Output)
                End If
                Me.DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If
            '' ---------------
            If Not Me.CablePort1.HasBeenDeletedByUser Then
                If Me.CablePort1.Output Is Nothing Then
                    Me.CablePort1.Output = Me.CreateCablePort1()
                ElseIf Not Me.IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                    Me.EvaluateCablePort1(Me.CablePort1.Output)
                End If
                Me.CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If
            '' ---------------
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        ' The port is built with the part number of the equipment's catalog part and port index 1,
        ' and the equipment acts as its system.
        Dim oCablePort1 As New Ingr.SP3D.Equipment.Middle.CablePort(Me._equipment.Part.PartNumber, 1, DirectCast(Me._equipment, Ingr.SP3D.Common.Middle.ISystem), False)
        oCablePort1.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim CablePort1 As Ingr.SP3D.Common.Middle.BusinessObject = DirectCast(oCablePort1, Ingr.SP3D.Common.Middle.BusinessObject)

        ' Evaluating right after construction gives the new port its placement type, location and
        ' normal before it is returned.
        Me.EvaluateCablePort1(CablePort1)
        Return CablePort1
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim oCablePort1 As Ingr.SP3D.Equipment.Middle.CablePort = DirectCast(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)
        oCablePort1.PortConstraint.PortPlacementType = Ingr.SP3D.Equipment.Middle.PortPlacementType.PlaceAtAngle
        Dim translation As Vector
        Dim eulerAngles As Vector
        Dim currentMatrix As Matrix4X4

        ' In the equipment's local frame the port sits at (-DimHubDist, 0, -DimLen/2 - DimHubH);
        ' with the defaults that is (-0.01905, 0, -0.085328125).
        translation = New Vector(-DimHubDist.Value, 0, (-DimLen.Value - 2 * DimHubH.Value) / 2)
        eulerAngles = New Vector(0, Math.PI / 2, 0)
        ' Multiplying by the equipment matrix carries the local placement into the equipment's
        ' current position. The returned Object is cast back to Matrix4X4 for the product.
        currentMatrix = _equipment.Matrix * DirectCast(Me.GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        oCablePort1.Location = currentMatrix.Origin
        ' With a quarter turn about Y, elements 0 to 2 of the local rotation are (0, 0, -1), so
        ' before the equipment matrix is applied the normal points along -Z.
        oCablePort1.NormalVector = currentMatrix.XAxis

    End Sub


    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim position As New Position(0, 0, 0)
        ' The datum shape is created at the local origin in the Graphics aspect, with the Negative
        ' axis direction.
        Dim datumShape As Ingr.SP3D.Equipment.Middle.GenericShape = MyBase.CreateDatumShape("DatumPoint1", AspectID.Graphics, Ingr.SP3D.Equipment.Middle.Services.AxisDirection.Negative, position, False)
        Dim DatumPoint1 As Ingr.SP3D.Common.Middle.BusinessObject = DirectCast(datumShape, Ingr.SP3D.Common.Middle.BusinessObject)

        Me.EvaluateDatumPoint1(DatumPoint1)
        Return DatumPoint1
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim datumShape As Ingr.SP3D.Equipment.Middle.GenericShape = DirectCast(businessObject, Ingr.SP3D.Equipment.Middle.GenericShape)
        Dim relativePosition As New Ingr.SP3D.Common.Middle.Position(0, 0, 0)

        ' Placing the datum at a zero offset from its parent keeps it on the equipment origin each
        ' time the assembly is evaluated.
        MyBase.SetChildPositonRelativeToParent(datumShape, relativePosition)
    End Sub

    Private Function ArcTan(ByVal d As Double) As Double
        ' Math.Atan returns radians between -π/2 and π/2.
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Custom Method used in Evaluate to Calculate the Weigth and CG of the equipment. Called either in Evaluate or by the default shape of the Equipment depending on the selection
    ''' </summary>
    ''' <param name="businessObject"></param>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
