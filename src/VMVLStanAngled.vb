' Defines a parametric equipment symbol for an angled light fixture. ConstructOutputs builds the
' physical-aspect solids from the eight dimension inputs, and EvaluateAssembly maintains a datum
' point and a cable port on the occurrence. Every solid is built in a local frame and placed with
' matrices from GetTransformationMatrix, which turns a translation and three angles into a 4x4
' matrix through a quaternion. A short lower arm rises from the origin. The remaining parts are
' composed with a shared matrix that moves to the top of that arm, tilts by a fixed angle, and
' then offsets along X by a computed arm length. EvaluateAssembly must cache the occurrence as
' Equipment before the port helpers run, because they read its part number and matrix.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports System.Collections.ObjectModel

''' <summary>
''' Several SimplePhysical outputs below are created only when their driving size is positive, so
''' the set of outputs this symbol produces varies with its inputs.
''' </summary>
<VariableOutputs(), CacheOption(CacheOptionType.Simple), SymbolVersion("1.0.0.0")>
Public Class VMVLStanAngled
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Assigned from Occurrence at the start of EvaluateAssembly. CreateCablePort1 and
    ''' EvaluateCablePort1 dereference it, so they depend on that assignment having already run.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Takes position 1 in the input list; the dimension inputs follow at positions 2 through 9.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' The final attribute argument is the default value. The worked numbers in the comments below
    ''' use these defaults.
    ''' </summary>
    <InputDouble(2, "DimArmWid", "Arm Width", 0.088646)>
    Public DimArmWid As InputDouble

    <InputDouble(3, "DimHatDep", "Hat Depth", 0.045212)>
    Public DimHatDep As InputDouble

    <InputDouble(4, "DimHatWid", "Hat Width", 0.295148)>
    Public DimHatWid As InputDouble

    <InputDouble(5, "DimHeadDep", "Head Depth", 0.28194)>
    Public DimHeadDep As InputDouble

    <InputDouble(6, "DimHeadDia", "Head Diameter", 0.258572)>
    Public DimHeadDia As InputDouble

    <InputDouble(7, "DimHToPole", "Head to Pole Center", 0.24765)>
    Public DimHToPole As InputDouble

    <InputDouble(8, "DimLFLen", "Light Fixture Length", 0.407162)>
    Public DimLFLen As InputDouble

    <InputDouble(9, "DimHousDia", "Housing Diameter", 0.258572)>
    Public DimHousDia As InputDouble


    ''' <summary>
    ''' Unlike the SimplePhysical solids, both of these outputs are produced in EvaluateAssembly,
    ''' and the user can delete them or take over their behaviour.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"),
        CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Supported)>
    Public DatumPoint1 As AssemblyOutput    '  Port for Datum //
    <AssemblyOutput(2, "CablePort1"),
        CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.NotSupported)>
    Public CablePort1 As AssemblyOutput    '  Port for Cable //


    ''' <summary>
    ''' ConstructOutputs fills this aspect's Outputs collection, keying each solid by a fixed
    ''' string.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition


    ''' <summary>
    ''' Copies the values of a PipePortDef into plain fields, splitting NPD into a numeric size and
    ''' a unit string.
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
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take the combined catalog values only when
            ' TerminationClass is 5 and are zero otherwise. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are always copied as they are.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0.0
                Me.SeatingDepth = 0.0
            End If
            Me.FlowDirection = pipePortDef.FlowDirection
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD is stored as two fields, Size and Units, so reading the size alone loses the
            ' unit it is measured in.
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

    ''' <summary>
    ''' Converts the Euler angles into a unit quaternion, treating Y as heading, Z as pitch and X as
    ''' bank. It expands that quaternion into the rotation held at indices 0-2, 4-6 and 8-10, puts
    ''' the translation at 12-14 and sets 1 at 15. With all angles zero, qw is 1 and the other
    ''' components are 0, which yields the identity rotation plus the translation. There is no
    ''' declared return type, so callers that need a Matrix4X4 cast the result, as
    ''' EvaluateCablePort1 does.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Each angle is halved here because quaternion components are built from half-angle sines
        ' and cosines.
        Dim sinHeading As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim cosHeading As Double = System.Math.Cos(eulerAngles.Y / 2)
        Dim sinPitch As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim cosPitch As Double = System.Math.Cos(eulerAngles.Z / 2)
        Dim sinBank As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim cosBank As Double = System.Math.Cos(eulerAngles.X / 2)

        Dim cosHeadingXcosPitch As Double = cosHeading * cosPitch
        Dim sinHeadingXsinPitch As Double = sinHeading * sinPitch
        Dim qx As Double = sinBank * cosHeadingXcosPitch - cosBank * sinHeadingXsinPitch
        Dim qy As Double = cosBank * sinHeading * cosPitch + sinBank * cosHeading * sinPitch
        Dim qz As Double = cosBank * cosHeading * sinPitch - sinBank * sinHeading * cosPitch
        Dim qw As Double = cosBank * cosHeadingXcosPitch + sinBank * sinHeadingXsinPitch

        Dim matrix As New Matrix4X4
        ' Each entry is the standard quaternion-to-rotation expansion. For a unit quaternion, the
        ' three basis rows stay unit length and mutually perpendicular, so the matrix neither
        ' scales nor skews.
        matrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        matrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz) : matrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        ' Indices 3, 7 and 11 stay zero and index 15 is one, so the matrix is a pure rotation plus
        ' translation with no projective part.
        matrix.SetIndexValue(3, 0.0)
        matrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        matrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz) : matrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        matrix.SetIndexValue(7, 0.0)
        matrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        matrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        matrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        matrix.SetIndexValue(11, 0.0) : matrix.SetIndexValue(12, translation.X) : matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z) : matrix.SetIndexValue(15, 1.0)

        Return matrix

    End Function

    ''' <summary>
    ''' Builds each solid in a local frame, transforms it and stores it under its key. The
    ''' expression (DimLFLen - DimHeadDia*0.5 - 0.030607)/Cos(angle) - (DimHeadDep -
    ''' DimHatDep*2.7)*Tan(angle) is repeated inline and is called L here. L is the inclined arm's
    ''' extrusion length and also the X offset of every head part, so a change to it must be made in
    ''' every copy.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim SymGeomHelper As New SymbolGeometryHelper

            Dim TransformationMatrix As New Matrix4X4
            Dim GlobalTransformationMatrix As New Matrix4X4
            Dim AssemblyGeometry As Geometry3d
            Dim profile As Collection(Of Position)
            Dim hinge_profile As Collection(Of Position)

            '*************************************************
            '           O U T P U T    O B J E C T S
            '*************************************************
            '
            ' 1.  Lighting Arm, lower part
            TransformationMatrix = GetTransformationMatrix(New Vector(-0.030607, 0.0, (DimHatDep.Value / 3 + DimHatDep.Value) / 2), New Vector(0.0, 0.0, 0.0))
            ' Each part resets the helper to a fresh Matrix4X4 and then positions its geometry
            ' with an explicit Transform, so no placement carries over from the previous part.
            SymGeomHelper.SetActiveMatrix(New Matrix4X4)
            profile = New Collection(Of Position)
            ' This is a closed rectangle in the YZ plane at X = 0, DimArmWid wide and
            ' 4/3·DimHatDep tall, centred on the origin. The fifth point repeats the first to
            ' close the line string.
            profile.Add(New Position(0.0, -DimArmWid.Value / 2, -(DimHatDep.Value / 3 + DimHatDep.Value) / 2, False))
            profile.Add(New Position(0.0, DimArmWid.Value / 2, -(DimHatDep.Value / 3 + DimHatDep.Value) / 2, False))
            profile.Add(New Position(0.0, DimArmWid.Value / 2, (DimHatDep.Value / 3 + DimHatDep.Value) / 2, False))
            profile.Add(New Position(0.0, -DimArmWid.Value / 2, (DimHatDep.Value / 3 + DimHatDep.Value) / 2, False))
            profile.Add(New Position(0.0, -DimArmWid.Value / 2, -(DimHatDep.Value / 3 + DimHatDep.Value) / 2, False))

            AssemblyGeometry = New Projection3d(New LineString3d(profile), New Vector(1.0, 0.0, 0.0), 0.061214, True)
            ' The translation built above lifts the rectangle by half its height, so the bar spans
            ' Z from 0 to 4/3·DimHatDep (0.060283 with defaults). It also shifts the bar back
            ' 0.030607 in X, so the 0.061214 extrusion, which is twice that shift, runs from X
            ' -0.030607 to +0.030607.
            AssemblyGeometry.Transform(TransformationMatrix)
            SimplePhysical.Outputs("ArmLower") = AssemblyGeometry

            ' This is the shared frame for every later part. Its origin sits at the top of the
            ' lower arm (Z = DimHatDep + DimHatDep/3), and it is rotated about Y by the negative
            ' of the fixed angle used in the Cos and Tan terms.
            GlobalTransformationMatrix = GetTransformationMatrix(New Vector(-0.030607, 0.0, DimHatDep.Value + DimHatDep.Value / 3), New Vector(0.0, -0.4363323129985824, 0.0))
            ' Worked example: with the defaults, DimLFLen - DimHeadDia/2 - 0.030607 = 0.247269 and
            ' DimHeadDep - 2.7·DimHatDep = 0.159868, which gives L ≈ 0.198. The inclined arm is
            ' built only when L > 0. The head parts below still use L as their X offset either
            ' way.
            If ((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825)) > 0 Then 'Set visibility of objects in next ' 1. Inclined Arm

                ' The profile is DimHatDep tall and centred on Z = 0. Shifting it by -DimHatDep/2
                ' makes it span Z from -DimHatDep to 0 in the tilted frame, so its top edge lies
                ' on the frame origin.
                TransformationMatrix = GetTransformationMatrix(New Vector(0.0, 0.0, -DimHatDep.Value / 2), New Vector(0.0, 0.0, 0.0))
                ' The local placement is composed with the shared tilted frame. Every head part
                ' below uses the same Global * local order, which keeps the parts aligned to the
                ' arm.
                TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
                SymGeomHelper.SetActiveMatrix(New Matrix4X4)
                profile = New Collection(Of Position)
                profile.Add(New Position(0.0, -DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                profile.Add(New Position(0.0, DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                profile.Add(New Position(0.0, DimArmWid.Value / 2, DimHatDep.Value / 2, False))
                profile.Add(New Position(0.0, -DimArmWid.Value / 2, DimHatDep.Value / 2, False))
                profile.Add(New Position(0.0, -DimArmWid.Value / 2, -DimHatDep.Value / 2, False))

                ' The profile is extruded along local +X by L, so the arm ends exactly where the
                ' head parts are placed.
                AssemblyGeometry = New Projection3d(New LineString3d(profile), New Vector(1.0, 0.0, 0.0), (DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), True)
                AssemblyGeometry.Transform(TransformationMatrix)
                SimplePhysical.Outputs("Arm") = AssemblyGeometry

            End If

            ' 2. Hat
            If DimHatDep.Value > 0.0 Then  'Set visibility of objects in next
                ' The hat sits at X = L and is turned a quarter turn about Y through the heading
                ' slot. Its radius is DimHeadDia/2 and its length is DimHatDep, and the guard
                ' skips it when DimHatDep is zero or negative.
                TransformationMatrix = GetTransformationMatrix(New Vector((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), 0.0, 0.0), New Vector(0.0, Math.PI / 2, 0.0))

                TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
                SymGeomHelper.SetActiveMatrix(New Matrix4X4)
                AssemblyGeometry = SymGeomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, DimHatDep.Value)
                AssemblyGeometry.Transform(TransformationMatrix)
                SimplePhysical.Outputs("Hat") = AssemblyGeometry
            End If
            ' 2a. Hat Lower end cap
            If DimHatDep.Value * 0.8 > 0.0 Then  'Set visibility of objects in next
                ' This cap sits one DimHatDep lower in local Z, with 0.98 of the head radius and
                ' 0.8·DimHatDep of length. Its guard holds exactly when DimHatDep > 0, the same
                ' condition as the hat.
                TransformationMatrix = GetTransformationMatrix(New Vector((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), 0.0, -DimHatDep.Value), New Vector(0.0, Math.PI / 2, 0.0))
                TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
                SymGeomHelper.SetActiveMatrix(New Matrix4X4)
                AssemblyGeometry = SymGeomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.98 / 2, DimHatDep.Value * 0.8)
                AssemblyGeometry.Transform(TransformationMatrix)
                SimplePhysical.Outputs("HatLower") = AssemblyGeometry
            End If

            ' 3. Hinge lower end side A
            TransformationMatrix = GetTransformationMatrix(New Vector((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), DimHeadDia.Value / 2 * 0.98, -DimHatDep.Value / 4 - DimHatDep.Value), New Vector(Math.PI, 0.0, Math.PI / 2))
            TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
            SymGeomHelper.SetActiveMatrix(New Matrix4X4)
            hinge_profile = New Collection(Of Position)
            ' This is the narrow end of the hinge: a 0.0254 by 0.00635 rectangle starting at Y =
            ' -DimHatDep/4. It is raised in Z by (DimHatWid - DimHeadDia)/2 plus 2% of the head
            ' radius, which is 0.018288 + 0.002586 = 0.020874 with defaults.
            hinge_profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            hinge_profile.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            hinge_profile.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            hinge_profile.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            hinge_profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))

            ' This is the wide end: a 0.0254 by DimHatDep/2 rectangle at Z = 0. Ruling between the
            ' two rectangles gives a tapered tab that reaches out by the distance computed above.
            profile = New Collection(Of Position)
            profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0.0))

            ' Ruled3d connects corresponding points of the two line strings, so both need the same
            ' number of points in the same winding.
            AssemblyGeometry = New Ruled3d(New LineString3d(hinge_profile), New LineString3d(profile), True)
            ' The extra constant matrix has a single 1 in each of its first three rows and
            ' columns, so it only permutes the axes of the hinge before the placement applies.
            AssemblyGeometry.Transform(TransformationMatrix * New Matrix4X4({0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower1") = AssemblyGeometry

            ' hinge lower end side B1
            TransformationMatrix = GetTransformationMatrix(New Vector((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), -(DimHeadDia.Value / 2) * 0.98, -DimHatDep.Value / 4 - DimHatDep.Value), New Vector(Math.PI, 0.0, -Math.PI / 2))
            TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
            SymGeomHelper.SetActiveMatrix(New Matrix4X4)
            hinge_profile = New Collection(Of Position)
            hinge_profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            hinge_profile.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            hinge_profile.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            hinge_profile.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            hinge_profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))

            profile = New Collection(Of Position)
            profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0.0))

            AssemblyGeometry = New Ruled3d(New LineString3d(hinge_profile), New LineString3d(profile), True)
            AssemblyGeometry.Transform(TransformationMatrix * New Matrix4X4({0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower2") = AssemblyGeometry

            ' hinge upper end side A
            TransformationMatrix = GetTransformationMatrix(New Vector((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), DimHeadDia.Value / 2 * 0.99, DimHatDep.Value / 4 - DimHatDep.Value), New Vector(0.0, 0.0, Math.PI / 2))
            TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
            SymGeomHelper.SetActiveMatrix(New Matrix4X4)
            hinge_profile = New Collection(Of Position)
            ' The upper hinges use 1% of the head radius instead of 2%, so the narrow end is
            ' raised by 0.018288 + 0.001293 = 0.019581 with defaults.
            hinge_profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            hinge_profile.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            hinge_profile.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            hinge_profile.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            hinge_profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))

            profile = New Collection(Of Position)
            profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0.0))

            AssemblyGeometry = New Ruled3d(New LineString3d(hinge_profile), New LineString3d(profile), True)
            AssemblyGeometry.Transform(TransformationMatrix * New Matrix4X4({0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper1") = AssemblyGeometry

            ' hinge second upper end side B
            TransformationMatrix = GetTransformationMatrix(New Vector((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), -(DimHeadDia.Value / 2) * 0.99, DimHatDep.Value / 4 - DimHatDep.Value), New Vector(0.0, 0.0, -Math.PI / 2))
            TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
            SymGeomHelper.SetActiveMatrix(New Matrix4X4)
            hinge_profile = New Collection(Of Position)
            hinge_profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            hinge_profile.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            hinge_profile.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            hinge_profile.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 2 / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            hinge_profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2 + 0.0 / 1000, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))

            profile = New Collection(Of Position)
            profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(-0.0127, -(DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(-0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(0.0127, (DimHatDep.Value / 2) / 2, 0.0))
            profile.Add(New Position(0.0127, -(DimHatDep.Value / 2) / 2, 0.0))

            AssemblyGeometry = New Ruled3d(New LineString3d(hinge_profile), New LineString3d(profile), True)
            AssemblyGeometry.Transform(TransformationMatrix * New Matrix4X4({0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper2") = AssemblyGeometry

            ' 4. Housing--------------------------------------------------------------
            If DimHeadDep.Value - DimHatDep.Value * 2.7 > 0.0 Then 'Set visibility of objects in next
                ' The housing is built only when DimHeadDep - 2.7·DimHatDep is positive, and that
                ' value becomes its length (0.159868 with defaults). It starts at local Z =
                ' -2.2·DimHatDep, which is -0.099466 with defaults.
                TransformationMatrix = GetTransformationMatrix(New Vector((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), 0.0, -(DimHatDep.Value * 1.2) - DimHatDep.Value), New Vector(0.0, Math.PI / 2, 0.0))
                TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
                SymGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius comes from DimHousDia, not DimHeadDia, so the housing can differ in
                ' width from the hat.
                AssemblyGeometry = SymGeomHelper.CreateCylinder(OccurrenceConnection, DimHousDia.Value / 2, DimHeadDep.Value - DimHatDep.Value * 2.7)
                AssemblyGeometry.Transform(TransformationMatrix)
                SimplePhysical.Outputs("Housing") = AssemblyGeometry
            End If
            ' 5. LED
            TransformationMatrix = GetTransformationMatrix(New Vector((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), 0.0, -(DimHeadDep.Value - DimHatDep.Value * 1.5) - DimHatDep.Value), New Vector(0.0, Math.PI / 2, 0.0))
            TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
            SymGeomHelper.SetActiveMatrix(New Matrix4X4)
            ' The dish radius is 0.4·DimHeadDia, and both remaining size arguments are
            ' DimHatDep/2.
            AssemblyGeometry = SymGeomHelper.CreateEllipticalDish(OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value / 2, DimHatDep.Value / 2)
            AssemblyGeometry.Transform(TransformationMatrix)
            SimplePhysical.Outputs("LED") = AssemblyGeometry

            ' 6. Luminaire
            If DimHatDep.Value * 0.4 > 0.0 Then  'Set visibility of objects in next
                ' This guard holds exactly when DimHatDep > 0. The disc sits at Z =
                ' -1.8·DimHatDep, which is -0.081382 with defaults.
                TransformationMatrix = GetTransformationMatrix(New Vector((DimLFLen.Value - DimHeadDia.Value * 0.5 - 0.030607) / Math.Cos(0.4363323129985825) - (DimHeadDep.Value - DimHatDep.Value * 2.7) * Math.Tan(0.4363323129985825), 0.0, -DimHatDep.Value * 0.8 - DimHatDep.Value), New Vector(0.0, Math.PI / 2, 0.0))
                TransformationMatrix = GlobalTransformationMatrix * TransformationMatrix
                SymGeomHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius is 0.35·DimHeadDia and the length is 0.4·DimHatDep.
                AssemblyGeometry = SymGeomHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value * 0.7 / 2, DimHatDep.Value * 0.4)
                AssemblyGeometry.Transform(TransformationMatrix)
                SimplePhysical.Outputs("Lumenaire1") = AssemblyGeometry
            End If

        Catch ex As Exception
            ' The exception is rethrown unchanged, so any failure building a solid reaches the
            ' caller with its original stack.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the two assembly outputs on each evaluation and then calls EvaluateWeightCG. The
    ''' cast on the next line must come first, because the cable-port helpers read _equipment.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            _equipment = CType(Occurrence, Equipment)
            '
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' The output is created only when none exists yet. An existing output is
                ' re-evaluated instead of being replaced.
                If (DatumPoint1.Output Is Nothing) Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    ' An output whose behaviour the user controls is left exactly as the user set
                    ' it.
                    If (Not IsBehaviorControlledByUser(DatumPoint1.Output)) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' Independent deletion is allowed only once the user controls the output.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            ' The cable port follows the same create, re-evaluate or leave-alone rules as the
            ' datum point.
            If Not CablePort1.HasBeenDeletedByUser Then
                If (CablePort1.Output Is Nothing) Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If (Not IsBehaviorControlledByUser(CablePort1.Output)) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' This runs after both outputs are settled. The EvaluateWeightCG body here is empty,
            ' so this call sets no weight or centre of gravity.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    '
    Private Function CreateCablePort1() As BusinessObject
        ' The port takes the equipment part's number, port index 1 and the equipment itself as its
        ' owner.
        Dim _CablePort1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        _CablePort1.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim result As BusinessObject = _CablePort1
        EvaluateCablePort1(result)
        Return result
    End Function
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim _CablePort1 = CType(businessObject, CablePort)
        ' Flexible placement is set on every evaluation, not only at creation.
        _CablePort1.PortConstraint.PortPlacementType = PortPlacementType.Flexible
        Dim Position As New Vector(0, 0, 0)
        ' With heading π/2, qy and qw are both sin(π/4). Matrix indices 0-2 then become (0, 0,
        ' -1), so the local X axis that supplies the port normal points along -Z before the
        ' equipment matrix is applied.
        Dim Orientation As New Vector(0, 1.5707963267948966, 0)
        Dim TransformationMatrix As Matrix4X4
        TransformationMatrix = _equipment.Matrix * CType(GetTransformationMatrix(Position, Orientation), Matrix4X4)

        'Cable Port attributes of Location and Normal direction should use the same local coordinate system as the equipment occurrence.
        _CablePort1.Location = TransformationMatrix.Origin
        ' Because the translation is zero, Location is the equipment's own origin, and the normal
        ' is the rotated X axis computed above.
        _CablePort1.NormalVector = TransformationMatrix.XAxis
    End Sub
    '
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum is a shape at the origin in the Datums aspect, with no axis direction.
        Dim DatumPoint1 = CreateDatumShape("DatumPoint1", AspectID.Datums, AxisDirection.None, New Position(0, 0, 0), False)
        Dim result As BusinessObject = DatumPoint1
        EvaluateDatumPoint1(result)
        Return result
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim DatumPoint1 = CType(businessObject, GenericShape)
        '
        Dim Origin As New Position(0, 0, 0)
        ' The datum is pinned to the parent's origin on every evaluation, so a moved datum returns
        ' there unless the user controls it.
        SetChildPositonRelativeToParent(DatumPoint1, Origin)
    End Sub
    '
    Private Function ArcTan(ByVal d As Double) As Double
        Dim TheAngle As Double
        ' formula for arc tangent or inverse tangent where d is the length of the opposite leg
        TheAngle = Math.Atan(d)
        Return TheAngle
    End Function
    '

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub


End Class
