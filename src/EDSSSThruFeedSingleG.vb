Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports System.Linq
Imports System.Collections.ObjectModel
''' <summary>
''' Each shape in ConstructOutputs is added only when its size test passes, so the set of named
''' outputs changes with the dimension values.
''' </summary>
<VariableOutputs>
<CacheOption(CType(4, Ingr.SP3D.Common.Middle.CacheOptionType))>
<SymbolVersion("1.0.0.0")>
Public Class EDSSSThruFeedSingleG

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble

    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble

    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble

    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)>
    Public DimDep As InputDouble

    <InputDouble(6, "DimHubD", "Hub Diameter", 0.01905)>
    Public DimHubD As InputDouble

    <InputDouble(7, "DimHubDist", "Hub Distance", 0.022225)>
    Public DimHubDist As InputDouble

    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble

    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)>
    Public DimInDep As InputDouble

    <InputDouble(10, "DimLen", "Enclosure Length", 0.130175)>
    Public DimLen As InputDouble

    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01031875)>
    Public DimMThk As InputDouble

    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.0508)>
    Public DimSThk As InputDouble

    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble

    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)>
    Public DimWid As InputDouble


    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput


    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput

    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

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

        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are copied only for termination class 5 and are
            ' zero for every other class. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth always keep the definition's values.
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

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Calculates and returns a transformation Matrix4X4 based on input rotations about the X, Y, and Z axes.
    ''' </summary>
    ''' <param name="translation">The translation vector</param>
    ''' <param name="eulerAngles">The euler angles in radians (Rotations about the X, Y and Z axes)</param>
    ''' <returns>4x4 Matrix</returns>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' Heading comes from the Y angle, attitude from Z and bank from X, so the rotations
        ' compose in that order. Swapping which angle feeds s1, s2 or s3 would move every placed
        ' shape.
        Dim s1 As Double = Math.Sin(eulerAngles.Y / 2)
        Dim c1 As Double = Math.Cos(eulerAngles.Y / 2)
        Dim s2 As Double = Math.Sin(eulerAngles.Z / 2)
        Dim c2 As Double = Math.Cos(eulerAngles.Z / 2)
        Dim s3 As Double = Math.Sin(eulerAngles.X / 2)
        Dim c3 As Double = Math.Cos(eulerAngles.X / 2)
        ' intermediate values:
        Dim c1c2 As Double = c1 * c2
        Dim s1s2 As Double = s1 * s2
        ' Quaternion
        Dim x As Double = s3 * c1c2 - c3 * s1s2
        Dim y As Double = c3 * s1 * c2 + s3 * c1 * s2
        Dim z As Double = c3 * c1 * s2 - s3 * s1 * c2
        Dim w As Double = c3 * c1c2 + s3 * s1s2

        Dim finalmat As Matrix4X4 = New Matrix4X4()  ' default constructor = identity matrix

        ' Indices 0 to 2 are the image of the X axis, 4 to 6 of Y and 8 to 10 of Z. The example
        ' above gives -1, 1 and -1 on the diagonal, which reverses X and Z and keeps Y. For (0,
        ' π/2, 0), index 2 is -1 and index 8 is 1, so X turns to -Z and Z turns to +X.
        finalmat.SetIndexValue(0, w * w + x * x - y * y - z * z)
        finalmat.SetIndexValue(1, 2 * x * y + 2 * w * z)
        finalmat.SetIndexValue(2, 2 * x * z - 2 * w * y)
        finalmat.SetIndexValue(3, 0)
        finalmat.SetIndexValue(4, 2 * x * y - 2 * w * z)
        finalmat.SetIndexValue(5, w * w - x * x + y * y - z * z)
        finalmat.SetIndexValue(6, 2 * y * z + 2 * w * x)
        finalmat.SetIndexValue(7, 0)
        finalmat.SetIndexValue(8, 2 * x * z + 2 * w * y)
        finalmat.SetIndexValue(9, 2 * y * z - 2 * w * x)
        finalmat.SetIndexValue(10, w * w - x * x - y * y + z * z)
        finalmat.SetIndexValue(11, 0)
        ' The translation sits in 12 to 14 and acts after the rotation, so each shape turns about
        ' its own origin before it is moved.
        finalmat.SetIndexValue(12, translation.X)
        finalmat.SetIndexValue(13, translation.Y)
        finalmat.SetIndexValue(14, translation.Z)
        finalmat.SetIndexValue(15, 1.0)

        Return (finalmat)
    End Function

    ' -----------
    ' ConstructOutputs
    ' -----------
    Protected Overrides Sub ConstructOutputs()
        Try

            Dim symbolGeometryHelper As SymbolGeometryHelper
            symbolGeometryHelper = New SymbolGeometryHelper()              ' construct symbolGeometryHelper

            'transformation matrices
            Dim translation As Vector
            Dim rotation As Vector
            Dim matU As Matrix4X4 = New Matrix4X4()                        ' initialize matrix for part occurence placements
            Dim mountMatrix As Matrix4X4 = New Matrix4X4()                 ' initialize matrix for mount placements
            Dim surfaceMatrix As Matrix4X4 = New Matrix4X4()
            ''''''''''''speicifc to part occurence(Enclosure)
            ' physical aspect
            If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then
                ' Place Box 1
                translation = New Vector(((-((DimDep.Value) - (DimInDep.Value)))), 0, 0)
                ' The guard reduces to DimInDep > 0, and DimInDep is also the projection length.
                ' Turning by π about Y sends the +X projection to -X, so the body fills x from
                ' -(DimDep - DimInDep) to -DimDep. With the defaults that is -0.009525 to
                ' -0.0777875. The outline is symmetric in Y and Z, so the turn changes nothing
                ' else.
                rotation = New Vector(0, Math.PI, 0)
                matU = GetTransformationMatrix(translation, rotation)

                ' Set active matrix to identity matrix (no placement)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Create the outline points for body
                Dim bodyOutlinePts As Collection(Of Position) = New Collection(Of Position)
                bodyOutlinePts.Add(New Position(0, -((DimWid.Value) / 2), -((DimLen.Value) / 2), False))
                bodyOutlinePts.Add(New Position(0, (DimWid.Value) / 2, -((DimLen.Value) / 2), False))
                bodyOutlinePts.Add(New Position(0, (DimWid.Value) / 2, (DimLen.Value) / 2, False))
                bodyOutlinePts.Add(New Position(0, -((DimWid.Value) / 2), (DimLen.Value) / 2, False))
                bodyOutlinePts.Add(New Position(0, -((DimWid.Value) / 2), -((DimLen.Value) / 2), False))

                ' Create the body projection
                Dim BodyBox1 As Geometry3d = New Projection3d(New LineString3d(bodyOutlinePts), New Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)

                ' Transform() the box to origin point and set x-axis in the direction of CablePort1
                BodyBox1.Transform(matU)

                ' Return the Box
                SimplePhysical.Outputs("BodyBox1") = BodyBox1
            End If
            ' physical aspect
            If DimLen.Value + 2 * DimHubH.Value > 0 Then
                ' Place Hub Cylinder1

                translation = New Vector((-DimHubDist.Value), 0, (((DimLen.Value) + 2 * (DimHubH.Value)) / 2))
                ' The length DimLen + 2·DimHubH equals the distance between the two cable port
                ' locations, 0.17145 for the defaults. The radius 1.25·DimHubD/2 (0.01190625)
                ' draws the hub a quarter wider than DimHubD. This translation and rotation are
                ' repeated in EvaluateCablePort1 and must change together.
                rotation = New Vector(0, Math.PI / 2, 0)
                matU = GetTransformationMatrix(translation, rotation)

                ' Set active matrix to identity matrix (no placement)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Create the cylinder at the origin, with x-direction normal to face.
                Dim HubCylinder1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2, (DimLen.Value) + 2 * (DimHubH.Value))

                ' Transform() the cylinder to origin point and set x-axis in the direction of CablePort1
                HubCylinder1.Transform(matU)

                ' Return the Hub Cylinder
                SimplePhysical.Outputs("HubCylinder1") = HubCylinder1
            End If




            ''''''''''''Speicifc to part occurence(Mount)
            'bolt placement
            ' Mount Place Bolts
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            ' Zero translation and zero angles give w = 1 and x = y = z = 0, so mountMatrix is the
            ' identity and multiplying by it leaves matU unchanged.
            mountMatrix = GetTransformationMatrix(translation, rotation)
            ' Bolts are drawn only when the mount has thickness, and each bolt is exactly DimMThk
            ' long.
            If DimMThk.Value > 0 Then
                ' Place Bolt
                translation = New Vector(0, DimBoltH.Value, (DimBoltV.Value) / 2)
                ' The two bolts sit at diagonally opposite corners, (DimBoltH, DimBoltV/2) and
                ' (-DimBoltH, -DimBoltV/2) in Y and Z. With the defaults these are ±0.0333375 and
                ' ±0.0746125. The π turn sends the cylinder's X direction to -X, the same side as
                ' the mount plates.
                rotation = New Vector(0, Math.PI, 0)
                matU = GetTransformationMatrix(translation, rotation)
                matU = mountMatrix * matU

                ' Set active matrix to identity matrix (no placement)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Create the outline cylinder at the origin, with x-direction normal to face.
                Dim Bolt1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value / 2), DimMThk.Value)

                ' Transform() the cylinder to origin point and set x-axis in the direction of CablePort1
                Bolt1.Transform(matU)

                ' Return the Bolt
                SimplePhysical.Outputs("Bolt1") = Bolt1
            End If
            If DimMThk.Value > 0 Then
                ' Place Bolt
                translation = New Vector(0, -((DimBoltH.Value)), -((DimBoltV.Value) / 2))
                rotation = New Vector(0, Math.PI, 0)
                matU = GetTransformationMatrix(translation, rotation)
                matU = mountMatrix * matU

                ' Set active matrix to identity matrix (no placement)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Create the outline cylinder at the origin, with x-direction normal to face.
                Dim Bolt2 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value / 2), DimMThk.Value)

                ' Transform() the cylinder to origin point and set x-axis in the direction of CablePort1
                Bolt2.Transform(matU)

                ' Return the Bolt
                SimplePhysical.Outputs("Bolt2") = Bolt2
            End If
            '''''''''''''Speicifc to part occurence(Mount)
            If DimHubH.Value * 1.25 > 0 Then
                'face placement
                'MountBox1
                translation = New Vector((-DimMThk.Value / 2), ((DimSW.Value) / 4 - (DimHubD.Value * 1.25) / 4), ((DimLen.Value) / 2 + (DimHubH.Value)))
                ' The guard amounts to DimHubH > 0. Because the rotation acts before the
                ' translation, the plate spans x from -DimMThk to 0. It runs 1.25·DimHubH inward
                ' from z = DimLen/2 + DimHubH.
                rotation = New Vector(0, Math.PI / 2, 0)
                matU = GetTransformationMatrix(translation, rotation)
                matU = mountMatrix * matU

                ' Set active matrix to identity matrix (no placement)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Create the outline points for MountBox1
                Dim MountBox1OutlinePts As Collection(Of Position) = New Collection(Of Position)
                ' A half-width of (DimSW/2 + 1.25·DimHubD/2)/2 about the centre DimSW/4 -
                ' 1.25·DimHubD/4 puts the edges at y = -1.25·DimHubD/2 and y = DimSW/2. The
                ' defaults give -0.01190625 to 0.04445, from the far side of the drawn hub to the
                ' cover edge.
                MountBox1OutlinePts.Add(New Position(0, -(((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2), -((DimMThk.Value) / 2), False))
                MountBox1OutlinePts.Add(New Position(0, ((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2, -((DimMThk.Value) / 2), False))
                MountBox1OutlinePts.Add(New Position(0, ((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2, (DimMThk.Value) / 2, False))
                MountBox1OutlinePts.Add(New Position(0, -(((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2), (DimMThk.Value) / 2, False))
                MountBox1OutlinePts.Add(New Position(0, -(((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2), -((DimMThk.Value) / 2), False))

                ' Create the MountBox1 projection
                Dim MountBox1 As Geometry3d = New Projection3d(New LineString3d(MountBox1OutlinePts), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)

                ' Transform() the Mount to origin point and set x-axis in the direction of CablePort1
                MountBox1.Transform(matU)

                ' Return the MountBox1
                SimplePhysical.Outputs("MountBox1") = MountBox1
            End If
            If DimHubH.Value * 1.25 > 0 Then
                'face placement
                'MountBox2
                translation = New Vector((-DimMThk.Value / 2), ((-DimSW.Value) / 4 + (DimHubD.Value * 1.25) / 4), ((-DimLen.Value) / 2 - (DimHubH.Value)))
                ' This mirrors MountBox1. The negated centre and the -π/2 turn place it at the
                ' other end, spanning y from -DimSW/2 to 1.25·DimHubD/2. It grows toward +z from
                ' -(DimLen/2 + DimHubH).
                rotation = New Vector(0, -Math.PI / 2, 0)
                matU = GetTransformationMatrix(translation, rotation)
                matU = mountMatrix * matU

                ' Set active matrix to identity matrix (no placement)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Create the outline points for MountBox2
                Dim MountBox2OutlinePts As Collection(Of Position) = New Collection(Of Position)
                MountBox2OutlinePts.Add(New Position(0, -(((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2), -((DimMThk.Value) / 2), False))
                MountBox2OutlinePts.Add(New Position(0, ((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2, -((DimMThk.Value) / 2), False))
                MountBox2OutlinePts.Add(New Position(0, ((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2, (DimMThk.Value) / 2, False))
                MountBox2OutlinePts.Add(New Position(0, -(((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2), (DimMThk.Value) / 2, False))
                MountBox2OutlinePts.Add(New Position(0, -(((DimSW.Value) / 2 + (DimHubD.Value * 1.25) / 2) / 2), -((DimMThk.Value) / 2), False))

                ' Create the MountBox2 projection
                Dim MountBox2 As Geometry3d = New Projection3d(New LineString3d(MountBox2OutlinePts), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)

                ' Transform() the Mount to origin point and set x-axis in the direction of CablePort1
                MountBox2.Transform(matU)

                ' Return the MountBox2
                SimplePhysical.Outputs("MountBox2") = MountBox2
            End If
            ''''''''''''speicifc to part occurence(Surface)
            'surface placement
            ' Surface Place Box 1
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            ' This is the identity for the same reason as mountMatrix.
            surfaceMatrix = GetTransformationMatrix(translation, rotation)
            If DimSThk.Value * 0.25 > 0 Then
                ' Place Box 1
                translation = New Vector(((-DimDep.Value)), 0, 0)
                ' Cover box 1 begins where the body ends, at x = -DimDep, and extends 0.25·DimSThk
                ' further out. The guard amounts to DimSThk > 0.
                rotation = New Vector(0, Math.PI, 0)
                matU = GetTransformationMatrix(translation, rotation)
                matU = surfaceMatrix * matU

                ' Set active matrix to identity matrix (no placement)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Create the outline points for body
                Dim SurfaceCoverBox1OutlinePts As Collection(Of Position) = New Collection(Of Position)
                SurfaceCoverBox1OutlinePts.Add(New Position(0, -((DimSW.Value) / 2), -((DimLen.Value) / 2), False))
                SurfaceCoverBox1OutlinePts.Add(New Position(0, (DimSW.Value) / 2, -((DimLen.Value) / 2), False))
                SurfaceCoverBox1OutlinePts.Add(New Position(0, (DimSW.Value) / 2, (DimLen.Value) / 2, False))
                SurfaceCoverBox1OutlinePts.Add(New Position(0, -((DimSW.Value) / 2), (DimLen.Value) / 2, False))
                SurfaceCoverBox1OutlinePts.Add(New Position(0, -((DimSW.Value) / 2), -((DimLen.Value) / 2), False))

                ' Create the body projection
                Dim SurfaceCoverBox1 As Geometry3d = New Projection3d(New LineString3d(SurfaceCoverBox1OutlinePts), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)

                ' Transform() the box to origin point and set x-axis in the direction of CablePort1
                SurfaceCoverBox1.Transform(matU)

                ' Return the Box
                SimplePhysical.Outputs("SurfaceCoverBox1") = SurfaceCoverBox1
            End If
            ' Surface Place Box 2
            If DimSThk.Value * 0.1 > 0 Then
                ' Place Box 2
                translation = New Vector((((-DimDep.Value) - DimSThk.Value * 0.9)), 0, 0)
                ' Box 2 starts 0.9·DimSThk beyond the body and is 0.1·DimSThk thick, so its outer
                ' face is at -DimDep - DimSThk. The defaults give x from -0.1235075 to -0.1285875.
                rotation = New Vector(0, Math.PI, 0)
                matU = GetTransformationMatrix(translation, rotation)
                matU = surfaceMatrix * matU

                ' Set active matrix to identity matrix (no placement)
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Create the outline points for body
                Dim SurfaceCoverBox2OutlinePts As Collection(Of Position) = New Collection(Of Position)
                ' Box 2 is 60% of DimSW wide and 10% of DimLen long.
                SurfaceCoverBox2OutlinePts.Add(New Position(0, -((DimSW.Value * 0.6) / 2), -((DimLen.Value * 0.1) / 2), False))
                SurfaceCoverBox2OutlinePts.Add(New Position(0, (DimSW.Value * 0.6) / 2, -((DimLen.Value * 0.1) / 2), False))
                SurfaceCoverBox2OutlinePts.Add(New Position(0, (DimSW.Value * 0.6) / 2, (DimLen.Value * 0.1) / 2, False))
                SurfaceCoverBox2OutlinePts.Add(New Position(0, -((DimSW.Value * 0.6) / 2), (DimLen.Value * 0.1) / 2, False))
                SurfaceCoverBox2OutlinePts.Add(New Position(0, -((DimSW.Value * 0.6) / 2), -((DimLen.Value * 0.1) / 2), False))

                ' Create the body projection
                Dim SurfaceCoverBox2 As Geometry3d = New Projection3d(New LineString3d(SurfaceCoverBox2OutlinePts), New Vector(1, 0, 0), DimSThk.Value * 0.1, True)

                ' Transform() the box to origin point and set x-axis in the direction of CablePort1
                SurfaceCoverBox2.Transform(matU)

                ' Return the Box
                SimplePhysical.Outputs("SurfaceCoverBox2") = SurfaceCoverBox2
            End If
            'surface prism placement
            Dim IsMirrored As Boolean = True
            ' The prism starts at the outer face of cover box 1. Its 0.65·DimSThk is exactly the
            ' gap between the end of box 1 and the start of box 2, since 0.25 + 0.65 + 0.1 = 1.
            translation = New Vector(((-DimDep.Value) - DimSThk.Value * 0.25), 0, 0)
            rotation = New Vector(0, Math.PI, 0)
            matU = GetTransformationMatrix(translation, rotation)
            ' The fixed matrix multiplied into matU below reassigns the trapezoid's axes. Read
            ' with the layout GetTransformationMatrix uses, it sends X to Y, Y to Z and Z to X.
            matU = surfaceMatrix * matU

            ' Set active matrix to identity matrix (no placement)
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

            ' Create the trapezoid at the origin, with x-direction normal to face.
            Dim SurfaceCoverPrism1 As Geometry3d = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, (DimSW.Value * 0.7), (DimLen.Value * 0.7), (DimSW.Value * 0.7), (DimLen.Value * 0.4), (DimSThk.Value * 0.65), IsMirrored)

            ' Transform() the Prism to origin point and set x-axis in the direction of CablePort1
            SurfaceCoverPrism1.Transform(matU * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

            ' Return the Prism
            SimplePhysical.Outputs("SurfaceCoverPrism1") = SurfaceCoverPrism1

        Catch ex As Exception
            Throw ''throwing an exception here renders an error symbol to make debugging easier
        End Try
    End Sub

    ' -----------
    ' EvaluateAssembly
    ' -----------
    Public Overrides Sub EvaluateAssembly()
        Try
            ' _equipment must be set before any Create or Evaluate call below, because each of
            ' them reads its part or matrix from it.
            _equipment = DirectCast(Me.Occurrence, Equipment)  ' since occurence already defined in parent class

            ' An output the user deleted is never recreated. One under user control is not
            ' re-evaluated, and only then may it be deleted on its own.
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(Me.DatumPoint1.Output)
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            If Not Me.CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(Me.CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not Me.CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(Me.CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Call WeightCG implementation
            EvaluateWeightCG(MyBase.Occurrence)

        Catch ex As Exception
            Throw  ' throwing an exception here renders an error symbol to make debugging easier
        End Try
    End Sub

    ' -----------
    ' CreateCablePort1
    ' -----------
    Private Function CreateCablePort1() As BusinessObject
        ' Construct the cable port
        Dim CablePort1 As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        'Setting the reference geometry
        CablePort1.PortConstraint.ReferenceGeometry = Me.CablePort1.Output

        ' The local CablePort1 hides the field of the same name, which is why the reference
        ' geometry line reaches the output through Me.
        Dim createdCablePort1 As BusinessObject = CablePort1

        ' Evaluate placement and derived properties
        EvaluateCablePort1(createdCablePort1)

        Return createdCablePort1
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim CablePort1 As CablePort = CType(businessObject, CablePort)
        ' The placement type is set on every evaluation, not only on creation.
        CablePort1.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        'Origin of Anchor :
        '((DimLen+2 * DimHubH)/2) from the face of Enclosure

        ' Construct CablePort1 relative to assembly Matrix
        Dim translation As Vector = New Vector((-DimHubDist.Value), 0, (((DimLen.Value) + 2 * (DimHubH.Value)) / 2)) ''Origin of Anchor
        Dim rotation As Vector = New Vector(0, Math.PI / 2, 0)
        ' The equipment matrix is applied after the local one, so Location and NormalVector are in
        ' model coordinates, while the graphics stay in symbol coordinates. The defaults put this
        ' port at local (-0.022225, 0, 0.085725). CType converts the function's untyped result
        ' before multiplying.
        Dim matrixResults As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation, rotation), Matrix4X4)
        CablePort1.Location = matrixResults.Origin
        CablePort1.NormalVector = matrixResults.XAxis
    End Sub

    ' --------------------
    ' CreateCablePort2
    ' --------------------
    Private Function CreateCablePort2() As BusinessObject
        ' Construct the cable port
        Dim CablePort2 As New CablePort(Me._equipment.Part.PartNumber, 2, Me._equipment, False)

        'Setting the reference geometry
        CablePort2.PortConstraint.ReferenceGeometry = Me.CablePort2.Output

        ' Evaluate placement and derived properties
        Dim createdCablePort2 As BusinessObject = CablePort2
        EvaluateCablePort2(createdCablePort2)

        Return createdCablePort2
    End Function

    ' -----------
    ' EvaluateCablePort2
    ' -----------
    Private Sub EvaluateCablePort2(ByVal createdCablePort2 As BusinessObject)
        Dim CablePort2 As CablePort = CType(createdCablePort2, CablePort)
        CablePort2.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        'Origin of Anchor :
        '((DimLen+2 * DimHubH)/2) from the face of Enclosure

        ' Construct CablePort2 relative to assembly Matrix
        Dim translation As Vector = New Vector((-DimHubDist.Value), 0, ((-DimLen.Value - 2 * DimHubH.Value) / 2))
        ' This matches CablePort1 with z negated, at the other end of the hub cylinder. The
        ' defaults give local z = -0.085725.
        Dim rotation As Vector = New Vector(0, Math.PI / 2, 0)
        Dim matrixResults As Matrix4X4 = Me._equipment.Matrix * CType(GetTransformationMatrix(translation, rotation), Matrix4X4)
        CablePort2.Location = matrixResults.Origin
        CablePort2.NormalVector = matrixResults.XAxis
    End Sub

    ' --------------------
    ' CreateDatumPoint
    ' --------------------
    Private Function CreateDatumPoint1() As BusinessObject

        ' Position DatumPoint1 relative to Equipment Matrix
        Dim datumPoint As New Position(0, 0, 0)
        ' The datum is created at the local origin, and EvaluateDatumPoint1 sets that position
        ' again right after.
        Dim datumPointCreated As GenericShape = MyBase.CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), datumPoint, False)

        'evaluate placement and derived properties of DatumPoint1
        Dim createdDatumPoint1 As BusinessObject = datumPointCreated
        EvaluateDatumPoint1(createdDatumPoint1)

        Return createdDatumPoint1
    End Function

    ' --------------------
    ' EvaluateDatumPoint
    ' --------------------
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPointCreated As GenericShape = CType(businessObject, GenericShape)

        ' Position DatumPoint1 relative to Equipment Matrix
        Dim datumPoint As New Position(0, 0, 0)
        ' Every evaluation puts the datum back at the equipment origin, whatever position it held
        ' before.
        MyBase.SetChildPositonRelativeToParent(datumPointCreated, datumPoint)
    End Sub
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function


#Region "WEIGHT & CG"
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region
End Class
