' Builds a parametric equipment symbol from thirteen input dimensions: a box body with a hub
' cylinder running through it, two bolts, two mounting tabs and a layered cover stacked along -X.
' ConstructOutputs makes each solid either from a rectangle or hexagon profile projected along X
' or from a helper cylinder. It places each solid with a matrix from GetTransformationMatrix and
' stores it under a string key in the physical aspect; a solid is left out whenever its governing
' dimension is not positive. EvaluateAssembly keeps a datum point and two cable ports up to date.
' The ports reuse the hub cylinder's translation and rotation, composed with the equipment's own
' matrix, so they follow the placed equipment. EvaluateAssembly must set _equipment from the
' occurrence before any port is created or evaluated, because those methods read its part number
' and matrix.
Option Explicit On

Imports System
Imports System.Collections.ObjectModel

Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Content.EquipmentAssemblyClass
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.Equipment.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services

''' <summary>
''' The symbol is declared with VariableOutputs, which matches ConstructOutputs adding each solid
''' only when its dimension test passes, so the set of physical outputs can differ from one set of
''' inputs to the next.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs(), SymbolVersion("1.0.0.0")> Public Class EFSESThruFeedSingleG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
    ''' <summary>
    ''' Holds the equipment occurrence, assigned at the start of EvaluateAssembly. The CablePort
    ''' create and evaluate methods read its part number and placement matrix, so they must not run
    ''' before that assignment.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' The catalog part is input index 1. The double inputs follow as indices 2 to 14, each
    ''' carrying a name, a description and a default value.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Both bolt cylinders take half of this as their radius: the default gives 0.004365625.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)> Public DimBoltDia As InputDouble

    ''' <summary>
    ''' Bolt1 sits at y = +DimBoltH, z = +DimBoltV/2 and Bolt2 at the negated pair, so with the
    ''' defaults the bolts land at (0, 0.0333375, 0.0746125) and (0, -0.0333375, -0.0746125),
    ''' diagonally opposite each other.
    ''' </summary>
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)> Public DimBoltH As InputDouble

    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)> Public DimBoltV As InputDouble

    ''' <summary>
    ''' Sets where the cover starts: every surface-cover piece is translated to x = -DimDep or
    ''' further along -X.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0635)> Public DimDep As InputDouble

    ''' <summary>
    ''' Scaled by 1.25 wherever it is used; the hub cylinder radius is DimHubD * 1.25 / 2, which is
    ''' 0.0079375 with the default.
    ''' </summary>
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)> Public DimHubD As InputDouble

    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)> Public DimHubDist As InputDouble

    ''' <summary>
    ''' The hub cylinder is DimLen + 2 * DimHubH long, so it sticks out DimHubH past each end of the
    ''' body; with the defaults that is 0.12938125 + 0.041275 = 0.17065625.
    ''' </summary>
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)> Public DimHubH As InputDouble

    ''' <summary>
    ''' Used as the body box's projection depth; the body is drawn only while this value is
    ''' positive.
    ''' </summary>
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.053975)> Public DimInDep As InputDouble

    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)> Public DimLen As InputDouble

    ''' <summary>
    ''' Gives the body box its Z extent and the cover pieces their scale; the cover outline spans
    ''' DimLen in Z, and the hexagon's corner radius is 0.35 * DimLen.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)> Public DimMThk As InputDouble

    ''' <summary>
    ''' Drives the stacking of the cover pieces along -X through fixed fractions: 0.25 for the first
    ''' box, 0.35 for the hexagon, 0.2 for the cylinder and the third box, and 0.05 for the second
    ''' box.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.060325)> Public DimSThk As InputDouble

    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)> Public DimSW As InputDouble

    <InputDouble(14, "DimWid", "Enclosure Width", 0.0889)> Public DimWid As InputDouble

    ''' <summary>
    ''' This datum shape is created by CreateDatumPoint1 and kept at a zero offset from the
    ''' equipment by EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE")>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Port 1 is placed at the +Z end of the hub and port 2 at the -Z end. Both ports have their
    ''' orientation properties marked read-only.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)>
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)>
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' Holds the solids that ConstructOutputs stores by key, such as BodyBox1 and Bolt1. The key
    ''' becomes the output name, so renaming one changes the output a model refers to.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Copies the fields of a catalog pipe port definition into plain fields. The only derived
    ''' values are FlangeProjection and SeatingDepth, whose values depend on the termination class.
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

        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only a flanged termination keeps a flange projection and seating depth; any other
            ' class gets 0 for both. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are still copied unconditionally.
            If (pipePortDef.TerminationClass = PortTerminationType.Flanged) Then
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
            ' The nominal pipe size is split into its numeric size and its unit string.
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
    ''' Builds a rotation from Euler angles by way of half-angle quaternion terms, taking Y first,
    ''' then Z, then X, and puts the translation in entries 12 to 14. For (0, PI, 0): sa = 1, ca =
    ''' 0, sb = sc = 0, cb = cc = 1, giving y = 1 and w = x = z = 0. Entries 0, 5 and 10 come
    ''' out as -1, 1 and -1, a half turn about Y that flips X and Z. The result is returned as
    ''' Object, so callers depend on the implicit conversion to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        Dim sa As Double = Math.Sin(eulerAngles.Y / 2)
        Dim ca As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sb As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cb As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sc As Double = Math.Sin(eulerAngles.X / 2)
        Dim cc As Double = Math.Cos(eulerAngles.X / 2)
        Dim cacb As Double = ca * cb
        Dim sasb As Double = sa * sb
        Dim x As Double = sc * cacb - cc * sasb
        Dim y As Double = cc * sa * cb + sc * ca * sb
        Dim z As Double = cc * ca * sb - sc * sa * cb
        Dim w As Double = cc * cacb + sc * sasb
        Dim matrix As New Matrix4X4()
        ' Entries 0 to 10, apart from 3 and 7, hold the standard quaternion rotation terms. For
        ' (0, PI/2, 0): sa = ca = 0.7071 and the other sines are 0, so y = w = 0.7071 and x = z =
        ' 0. Entries 0 to 2 then come out as 0, 0, -1 and entries 8 to 10 as 1, 0, 0, a quarter
        ' turn about Y.
        matrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        matrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        matrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        ' Entries 3, 7 and 11 stay 0 and entry 15 is 1, so the matrix is a plain rotation plus
        ' translation with no perspective terms.
        matrix.SetIndexValue(3, 0)
        matrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        matrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        matrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        matrix.SetIndexValue(7, 0)
        matrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        matrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        matrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        matrix.SetIndexValue(11, 0)
        ' The translation is written as given and is not rotated, so it places the origin of the
        ' rotated shape directly.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)
        Return matrix
    End Function

    Protected Overrides Sub ConstructOutputs()
        Try
            ' A single helper builds every cylinder. Its active matrix is reset before each piece,
            ' so each solid is positioned only by the Transform call that follows it.
            Dim symbolGeomHlpr As New SymbolGeometryHelper

            'Set the Origin and Z-Axis
            Dim translation As Vector
            Dim eulerAngles As Vector

            ' BS is the base for the body and the bolt and mount pieces, MS is the per-piece
            ' matrix, and HS is the base for the cover pieces. BS and HS are both reset to the
            ' identity before they are used as bases.
            Dim localMatrixBS As Matrix4X4 = New Matrix4X4
            Dim localMatrixMS As Matrix4X4 = New Matrix4X4
            Dim localMatrixHS As Matrix4X4 = New Matrix4X4

            Dim bodybox1 As Geometry3d
            ' The test simplifies to DimInDep > 0. With the defaults, the 0.053975-deep box is
            ' turned to face -X by the half turn and shifted by -(0.0635 - 0.053975) = -0.009525,
            ' so it spans x = -0.009525 to -0.0635, the full DimDep.
            If (DimDep.Value - (DimDep.Value - DimInDep.Value) > 0) Then
                translation = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                localMatrixBS = GetTransformationMatrix(translation, eulerAngles)
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                Dim ptcoll1 As New Collection(Of Position)()
                ' The rectangle lies in the YZ plane, DimWid wide and DimLen tall. Its fifth point
                ' repeats the first so that the line string is closed before projection.
                ptcoll1.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                ptcoll1.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
                ptcoll1.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
                ptcoll1.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
                ptcoll1.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
                bodybox1 = New Projection3d(New LineString3d(ptcoll1), New Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)
                bodybox1.Transform(localMatrixBS)
                SimplePhysical.Outputs("BodyBox1") = bodybox1
            End If

            Dim hubcylinder1 As Geometry3d
            ' The same translation and Y quarter turn are used by EvaluateCablePort1, so port 1
            ' sits where this cylinder is placed. With the defaults that is x = -0.01905 and z =
            ' 0.085328125.
            If (DimLen.Value + (2 * DimHubH.Value) > 0) Then
                translation = New Vector(-DimHubDist.Value, 0, (DimLen.Value + (2 * DimHubH.Value)) / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                localMatrixBS = GetTransformationMatrix(translation, eulerAngles)
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                ' The cylinder is created at the helper's reset matrix and only then moved by the
                ' transform. Changing the rotation here without changing it in EvaluateCablePort1
                ' would separate the port from the hub.
                hubcylinder1 = symbolGeomHlpr.CreateCylinder(OccurrenceConnection, (DimHubD.Value * 1.25) / 2, DimLen.Value + (2 * DimHubH.Value))
                hubcylinder1.Transform(localMatrixBS)
                SimplePhysical.Outputs("HubCylinder1") = hubcylinder1
            End If

            ' Zero angles and zero translation make BS the identity, so the products below leave
            ' each bolt and mount matrix unchanged. A non-zero value here would move both bolts
            ' and both mount boxes together.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixBS = GetTransformationMatrix(translation, eulerAngles)

            Dim bolt1 As Geometry3d
            ' Each bolt is a cylinder DimMThk long with radius DimBoltDia/2, turned half a turn
            ' about Y.
            If (DimMThk.Value > 0) Then
                translation = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                localMatrixMS = GetTransformationMatrix(translation, eulerAngles)
                ' The base matrix is on the left, so the piece's own rotation and offset act in
                ' the base frame.
                localMatrixMS = localMatrixBS * localMatrixMS
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                bolt1 = symbolGeomHlpr.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                bolt1.Transform(localMatrixMS)
                SimplePhysical.Outputs("Bolt1") = bolt1
            End If

            Dim bolt2 As Geometry3d
            If (DimMThk.Value > 0) Then
                ' Bolt2 mirrors Bolt1 through the origin in Y and Z, keeping the two bolts
                ' diagonally opposite.
                translation = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                localMatrixMS = GetTransformationMatrix(translation, eulerAngles)
                localMatrixMS = localMatrixBS * localMatrixMS
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                bolt2 = symbolGeomHlpr.CreateCylinder(OccurrenceConnection, DimBoltDia.Value / 2, DimMThk.Value)
                bolt2.Transform(localMatrixMS)
                SimplePhysical.Outputs("Bolt2") = bolt2
            End If

            Dim mountbox1 As Geometry3d
            ' The test is equivalent to DimHubH > 0. Without a hub height, both mount tabs are
            ' left out.
            If (DimHubH.Value * 1.25 > 0) Then
                ' With the defaults the tab is offset by y = 0.022225 - 0.00396875 = 0.01825625
                ' and z = 0.064690625 + 0.0206375 = 0.085328125, the same z as port 1. It is
                ' offset by -DimMThk/2 in x.
                translation = New Vector(-DimMThk.Value / 2, DimSW.Value / 4 - (DimHubD.Value * 1.25) / 4, DimLen.Value / 2 + DimHubH.Value)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                localMatrixMS = GetTransformationMatrix(translation, eulerAngles)
                localMatrixMS = localMatrixBS * localMatrixMS
                symbolGeomHlpr.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                Dim ptcoll1 As New Collection(Of Position)()
                ' The half-width is (DimSW/2 + 1.25*DimHubD/2)/2, which is (0.04445 + 0.0079375)/2
                ' = 0.02619375 with the defaults. The tab is DimMThk tall and is projected
                ' 1.25*DimHubH = 0.02579688.
                ptcoll1.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                ptcoll1.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                ptcoll1.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                ptcoll1.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                ptcoll1.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                mountbox1 = New Projection3d(New LineString3d(ptcoll1), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                mountbox1.Transform(localMatrixMS)
                SimplePhysical.Outputs("MountBox1") = mountbox1
            End If

            Dim mountbox2 As Geometry3d
            If (DimHubH.Value * 1.25 > 0) Then
                ' MountBox2 negates the y and z offsets and uses -PI/2 instead of PI/2, which
                ' places it at the hub's -Z end, where port 2 sits.
                translation = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + (DimHubD.Value * 1.25) / 4, -DimLen.Value / 2 - DimHubH.Value)
                eulerAngles = New Vector(0, -Math.PI / 2, 0)
                localMatrixMS = GetTransformationMatrix(translation, eulerAngles)
                localMatrixMS = localMatrixBS * localMatrixMS
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                Dim ptcoll1 As New Collection(Of Position)()
                ptcoll1.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                ptcoll1.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                ptcoll1.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                ptcoll1.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, DimMThk.Value / 2, False))
                ptcoll1.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * 1.25 / 2) / 2, -DimMThk.Value / 2, False))
                mountbox2 = New Projection3d(New LineString3d(ptcoll1), New Vector(1, 0, 0), DimHubH.Value * 1.25, True)
                mountbox2.Transform(localMatrixMS)
                SimplePhysical.Outputs("MountBox2") = mountbox2
            End If

            ' HS is the identity, so every cover piece below is placed by its own matrix alone.
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixHS = GetTransformationMatrix(translation, eulerAngles)

            Dim surfacecoverbox1 As Geometry3d
            ' The first cover layer uses a DimSW by DimLen outline, 0.25*DimSThk thick, starting
            ' at x = -DimDep. With the defaults, after the half turn it spans x = -0.0635 to
            ' -0.07858125.
            If (DimSThk.Value * 0.25 > 0) Then
                translation = New Vector(-DimDep.Value, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                localMatrixMS = GetTransformationMatrix(translation, eulerAngles)
                localMatrixMS = localMatrixHS * localMatrixMS
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                Dim ptcoll1 As New Collection(Of Position)()
                ptcoll1.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                ptcoll1.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
                ptcoll1.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
                ptcoll1.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
                ptcoll1.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
                surfacecoverbox1 = New Projection3d(New LineString3d(ptcoll1), New Vector(1, 0, 0), DimSThk.Value * 0.25, True)
                surfacecoverbox1.Transform(localMatrixMS)
                SimplePhysical.Outputs("SurfaceCoverBox1") = surfacecoverbox1
            End If

            Dim surfacecoverbox2 As Geometry3d
            If (DimSThk.Value * 0.05 > 0) Then
                ' With the defaults, x = -0.0635 - 0.04826 = -0.11176 and the z offset is
                ' 0.6*DimSW/4 = 0.01334.
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.8, 0, DimSW.Value * 0.6 / 4)
                eulerAngles = New Vector(0, Math.PI, 0)
                localMatrixMS = GetTransformationMatrix(translation, eulerAngles)
                localMatrixMS = localMatrixHS * localMatrixMS
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                Dim ptcoll1 As New Collection(Of Position)()
                ' The profile's half-height in Z is also 0.6*DimSW/4, so after the half turn and
                ' the z offset this thin bar runs from z = 0 to z = 0.02667 with the defaults.
                ptcoll1.Add(New Position(0, -DimSW.Value * 0.05 / 2, -(DimSW.Value * 0.6 / 2) / 2, False))
                ptcoll1.Add(New Position(0, (DimSW.Value * 0.05) / 2, -(DimSW.Value * 0.6 / 2) / 2, False))
                ptcoll1.Add(New Position(0, (DimSW.Value * 0.05) / 2, (DimSW.Value * 0.6 / 2) / 2, False))
                ptcoll1.Add(New Position(0, -DimSW.Value * 0.05 / 2, (DimSW.Value * 0.6 / 2) / 2, False))
                ptcoll1.Add(New Position(0, -DimSW.Value * 0.05 / 2, -(DimSW.Value * 0.6 / 2) / 2, False))
                surfacecoverbox2 = New Projection3d(New LineString3d(ptcoll1), New Vector(1, 0, 0), DimSThk.Value * 0.05, True)
                surfacecoverbox2.Transform(localMatrixMS)
                SimplePhysical.Outputs("SurfaceCoverBox2") = surfacecoverbox2
            End If

            Dim surfacecoverbox3 As Geometry3d
            ' The third box starts at the same x as SurfaceCoverBox2, -0.11176 with the defaults.
            ' Its profile is DimSW/8 wide in Y and 0.48*DimSW tall in Z.
            If (DimSThk.Value * 0.2 > 0) Then
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.8, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                localMatrixMS = GetTransformationMatrix(translation, eulerAngles)
                localMatrixMS = localMatrixHS * localMatrixMS
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                Dim ptcoll1 As New Collection(Of Position)()
                ptcoll1.Add(New Position(0, -(DimSW.Value * 0.25 / 2) / 2, -(DimSW.Value * 0.48) / 2, False))
                ptcoll1.Add(New Position(0, (DimSW.Value * 0.25 / 2) / 2, -(DimSW.Value * 0.48) / 2, False))
                ptcoll1.Add(New Position(0, (DimSW.Value * 0.25 / 2) / 2, (DimSW.Value * 0.48) / 2, False))
                ptcoll1.Add(New Position(0, -(DimSW.Value * 0.25 / 2) / 2, (DimSW.Value * 0.48) / 2, False))
                ptcoll1.Add(New Position(0, -(DimSW.Value * 0.25 / 2) / 2, -(DimSW.Value * 0.48) / 2, False))
                surfacecoverbox3 = New Projection3d(New LineString3d(ptcoll1), New Vector(1, 0, 0), DimSThk.Value * 0.2, True)
                surfacecoverbox3.Transform(localMatrixMS)
                SimplePhysical.Outputs("SurfaceCoverBox3") = surfacecoverbox3
            End If

            Dim surfacecylinder1 As Geometry3d
            If (DimSThk.Value * 0.2 > 0) Then
                ' With the defaults the cylinder is placed at x = -0.099695 with radius 0.022225.
                ' Adding its length of 0.2*DimSThk = 0.012065 gives -0.11176, the x at which
                ' SurfaceCoverBox2 and SurfaceCoverBox3 start.
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.6, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                localMatrixMS = GetTransformationMatrix(translation, eulerAngles)
                localMatrixMS = localMatrixHS * localMatrixMS
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                surfacecylinder1 = symbolGeomHlpr.CreateCylinder(OccurrenceConnection, (DimSW.Value * 0.5) / 2, DimSThk.Value * 0.2)
                surfacecylinder1.Transform(localMatrixMS)
                SimplePhysical.Outputs("SurfaceCylinder1") = surfacecylinder1
            End If

            Dim surfacehexagonal1 As Geometry3d
            ' The hexagon starts at x = -0.07858125, where the first cover layer ends. Its depth
            ' of 0.35*DimSThk = 0.02111375 brings it to -0.099695, the cylinder's placement.
            If (DimSThk.Value * 0.35 > 0) Then
                translation = New Vector(-DimDep.Value - DimSThk.Value * 0.25, 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                localMatrixMS = GetTransformationMatrix(translation, eulerAngles)
                localMatrixMS = localMatrixHS * localMatrixMS
                symbolGeomHlpr.SetActiveMatrix(New Matrix4X4)
                Dim ptcoll1 As New Collection(Of Position)()
                ' The six corners lie on a circle of radius r = 0.35*DimLen with points at plus
                ' and minus r in Z. The side corners sit at y = ±sin(60°)*r and z = ±r/2. With the
                ' defaults r = 0.04528344, and the seventh point closes the outline.
                ptcoll1.Add(New Position(0, 0, -(DimLen.Value * 0.35)))
                ptcoll1.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * (DimLen.Value * 0.35), -(DimLen.Value * 0.35) / 2))
                ptcoll1.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * (DimLen.Value * 0.35), (DimLen.Value * 0.35) / 2))
                ptcoll1.Add(New Position(0, 0, DimLen.Value * 0.35))
                ptcoll1.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * (DimLen.Value * 0.35), (DimLen.Value * 0.35) / 2))
                ptcoll1.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * (DimLen.Value * 0.35), -(DimLen.Value * 0.35) / 2))
                ptcoll1.Add(New Position(0, 0, -(DimLen.Value * 0.35)))
                surfacehexagonal1 = New Projection3d(New LineString3d(ptcoll1), New Vector(1, 0, 0), DimSThk.Value * 0.35, True)
                surfacehexagonal1.Transform(localMatrixMS)
                SimplePhysical.Outputs("SurfaceHexagonalSolid1") = surfacehexagonal1
            End If

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixBS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixHS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixBS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixHS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixBS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixHS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixBS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixHS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixBS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixHS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixBS = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            localMatrixHS = GetTransformationMatrix(translation, eulerAngles)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Evaluates this instance.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This assignment must come first, because the create and evaluate methods for both
            ' ports read _equipment.
            _equipment = Occurrence

            ' Each output follows the same cycle. An output the user deleted is left alone, and a
            ' missing one is created. An existing one is recomputed only while the user has not
            ' taken control of its behavior.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' The output can be deleted on its own only once the user controls its behavior.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "CablePort1 Evaluation "
    Private Function CreateCablePort1() As BusinessObject
        ' Creates port 1 for the equipment's part number and places it at once through
        ' EvaluateCablePort1, so a new port and a re-evaluated one get the same placement.
        Dim cableport As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cableport.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = cableport
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cableport As CablePort = DirectCast(businessObject, CablePort)
        cableport.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry
        Dim translation As Vector
        Dim eulerAngles As Vector

        ' This matches the HubCylinder1 placement: x = -DimHubDist, z = half the hub length, which
        ' with the defaults is (-0.01905, 0, 0.085328125).
        translation = New Vector(-DimHubDist.Value, 0, (DimLen.Value + (2 * DimHubH.Value)) / 2)
        eulerAngles = New Vector(0, Math.PI / 2, 0)

        ' The equipment matrix is on the left, so the local port frame is carried into the
        ' equipment's placed position. Location takes the composed origin and the normal takes the
        ' composed X axis.
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(translation, eulerAngles)
        cableport.Location = portMatrix.Origin
        cableport.NormalVector = portMatrix.XAxis
    End Sub
#End Region

#Region "CablePort2 Evaluation "
    Private Function CreateCablePort2() As BusinessObject
        Dim cableport As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cableport.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As BusinessObject = cableport
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim cableport As CablePort = DirectCast(businessObject, CablePort)
        cableport.PortConstraint.PortPlacementType = PortPlacementType.ReferenceGeometry
        Dim translation As Vector
        Dim eulerAngles As Vector

        ' This is the port 1 translation with z negated, which puts port 2 at the opposite hub
        ' end, z = -0.085328125 with the defaults. It keeps the same Y quarter turn.
        translation = New Vector(-DimHubDist.Value, 0, (-DimLen.Value - (2 * DimHubH.Value)) / 2)
        eulerAngles = New Vector(0, Math.PI / 2, 0)

        Dim portMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(translation, eulerAngles)
        cableport.Location = portMatrix.Origin
        cableport.NormalVector = portMatrix.XAxis
    End Sub
#End Region

#Region "DatumPoint1 Evaluation "
    Private Function CreateDatumPoint1() As BusinessObject
        Dim offSet As New Position(0, 0, 0)
        ' Creates the datum shape in the reference geometry aspect with XY axes at a zero offset,
        ' then runs the same evaluation used on later updates.
        Dim datumPoint As GenericShape = MyBase.CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.XY, offSet, False)

        Dim businessObject As BusinessObject = datumPoint
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPoint As GenericShape = DirectCast(businessObject, GenericShape)

        Dim offSet As New Position(0, 0, 0)
        ' Every evaluation resets the datum to a zero offset relative to its parent, so it always
        ' stays at the equipment's origin.
        MyBase.SetChildPositonRelativeToParent(datumPoint, offSet)
    End Sub
#End Region

    ''' <summary>
    ''' Returns the arctangent of d in radians, between -PI/2 and PI/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#Region "ICustomWeightCG Members"

    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG


    End Sub

#End Region

End Class
