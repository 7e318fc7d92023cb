' Builds a parametric electrical equipment symbol from eight length inputs. ConstructOutputs turns
' those lengths into bolts, rectangular blocks, a hub, supports and two cap-and-hinge groups in
' the Physical aspect. EvaluateAssembly creates or re-evaluates a datum point and two cable ports
' on the equipment occurrence. Every placement goes through GetTransformationMatrix, which turns a
' translation and three rotation angles into a 4x4 matrix. Groups of parts share offsetMatrix,
' capMatrix/capMatrix2 and shiftMatrix, so those parts move together. EvaluateAssembly must set
' _equipment before any port routine runs, because those routines read its part number and matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

' * Symbol Class ( Symbols for different Electrical products)
' *Description  : Parametric ENR symbol

<CacheOption(CacheOptionType.Cacheable), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class ENRThruFeedTwoG
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the occurrence cast to Equipment. It is assigned at the start of EvaluateAssembly and
    ''' read by the cable port routines, so it is Nothing until EvaluateAssembly has run.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Plain holder that copies a piping port definition into fields, converting each value with
    ''' CLng, CDbl or CStr. A value that cannot be converted or overflows a Long makes the
    ''' conversion throw inside the constructor.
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

        ''' <summary>
        ''' Copies every field from pipePortDef one to one. FlangeProjection and SeatingDepth are
        ''' the exceptions: they are filled conditionally.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            'Assign PortDefinition Data to PipingPort class object
            EndPractice = CLng(pipePortDef.EndPractice)
            EndPreparation = CLng(pipePortDef.EndPreparation)
            EndStandard = CLng(pipePortDef.EndStandard)
            FlangeOrHubOutsideDiameter = CDbl(pipePortDef.FlangeOrHubOutsideDiameter)
            FlangeOrHubThickness = CDbl(pipePortDef.FlangeOrHubThickness)
            FlangeOrMechanicalGrooveWidth = CDbl(pipePortDef.FlangeOrMechanicalGrooveWidth)
            FlangeProjectionOrSocketOffset = CDbl(pipePortDef.FlangeProjectionOrSocketOffset)
            ' Only termination class 5 carries a flange projection and seating depth. For any
            ' other class both are forced to 0. The raw FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth are still copied unchanged, so the conditional fields
            ' can differ from the raw ones.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = CDbl(pipePortDef.FlangeProjectionOrSocketOffset)
                SeatingDepth = CDbl(pipePortDef.SeatingOrGrooveOrSocketDepth)
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If

            FlowDirection = CLng(pipePortDef.FlowDirection)
            ID = CStr(pipePortDef.Id)
            LinerThicknessAtFaceOfFlange = CDbl(pipePortDef.LinerThicknessAtFaceOfFlange)
            LinerThicknessAtInsideDiameter = CDbl(pipePortDef.LinerThicknessAtInsideDiameter)
            ' NPD is split into its numeric size and a unit string, so later code has to read
            ' NPDUnitType to interpret NPD.
            NPD = CDbl(pipePortDef.NPD.Size)
            NPDUnitType = CStr(pipePortDef.NPD.Units)
            PipingInsideDiameter = CDbl(pipePortDef.PipingInsideDiameter)
            PipingOutsideDiameter = CDbl(pipePortDef.PipingOutsideDiameter)
            PipingPointBasis = CLng(pipePortDef.PipingPointBasis)
            PortIndex = CLng(pipePortDef.PortIndex)
            PressureRating = CLng(pipePortDef.PressureRating)
            RaisedFaceOrSocketDiameter = CDbl(pipePortDef.RaisedFaceOrSocketDiameter)
            RatingPractice = CLng(pipePortDef.RatingPractice)
            ReinforcedWallThickness = CDbl(pipePortDef.ReinforcedWallThickness)
            SchedulePractice = CLng(pipePortDef.SchedulePractice)
            ScheduleThickness = CLng(pipePortDef.ScheduleThickness)
            SeatingOrGrooveOrSocketDepth = CDbl(pipePortDef.SeatingOrGrooveOrSocketDepth)
            TerminationClass = CLng(pipePortDef.TerminationClass)
            TerminationSubClass = CLng(pipePortDef.TerminationSubClass)
            WallThicknessOrGrooveSetback = CDbl(pipePortDef.WallThicknessOrGrooveSetback)
        End Sub
    End Class

    ''' <summary>
    ''' Input indices define the order of the symbol inputs. The catalog part is first and the eight
    ''' lengths follow as 2 to 9.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    <InputDouble(2, "DimENR_BD", "Bolt Diameter", 0.00873125)>
    Public DimENR_BD As InputDouble

    ''' <summary>
    ''' Defaults are written in inches and converted to metres by *25.4/1000. For example, 2.625 in
    ''' gives 0.066675 m.
    ''' </summary>
    <InputDouble(3, "DimENR_BW", "Bolt Horizontal Distance", 2.625 * 25.4 / 1000)>
    Public DimENR_BW As InputDouble

    <InputDouble(4, "DimENR_H", "Enclosure Height", 0.12938125)>
    Public DimENR_H As InputDouble

    <InputDouble(5, "DimENR_HB", "Bolt Vertical Distance", 5.875 * 25.4 / 1000)>
    Public DimENR_HB As InputDouble

    <InputDouble(6, "DimENR_HU", "Hub Size", 0.5 * 25.4 / 1000)>
    Public DimENR_HU As InputDouble

    <InputDouble(7, "DimENR_L", "Enclosure Length", 6.875 * 25.4 / 1000)>
    Public DimENR_L As InputDouble

    <InputDouble(8, "DimENR_TH", "Total Height", 6.750 * 25.4 / 1000)>
    Public DimENR_TH As InputDouble

    ''' <summary>
    ''' Used as the extrusion length of Body and divided by 1.86 to get the sideways offset of the
    ''' second cap group.
    ''' </summary>
    <InputDouble(9, "DimENR_A", "A", 0.1920875)>
    Public DimENR_A As InputDouble

    ''' <summary>
    ''' All physical geometry is stored in this aspect's Outputs under fixed keys such as "Bolt" or
    ''' "Cap2". A key is only written when its size test passes.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Created and re-evaluated in EvaluateAssembly at the symbol origin.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE")>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' First cable port. It is placed at the bottom end of the hub axis by EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.None)>
    Public CablePort1 As AssemblyOutput

    ''' <summary>
    ''' Second cable port. It mirrors CablePort1 at the top end of the hub axis.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.None)>
    Public CablePort2 As AssemblyOutput

    ''' <summary>
    ''' The rotation is built as a quaternion and then expanded into a matrix. The returned matrix
    ''' keeps the rotated X, Y and Z axes in entries 0–2, 4–6 and 8–10, and the translation in
    ''' 12–14. Angles are in radians; this class passes only 0, 45° or 90°.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        '        Functions Written to create a Local Transformation Matrix for the Symbol
        '        This approach of defining local matrix is being followed as similar Matrix4X4
        '        type is not existing in both VB and VBA
        '

        Dim sH As Double
        Dim cH As Double
        Dim sA As Double
        Dim cA As Double
        Dim sB As Double
        Dim cB As Double

        ' Half angles for the quaternion. Y pairs with sH/cH, Z with sA/cA, and X with sB/cB.
        sH = Math.Sin((eulerAngles.Y / 2.0))
        cH = Math.Cos((eulerAngles.Y / 2.0))
        sA = Math.Sin((eulerAngles.Z / 2.0))
        cA = Math.Cos((eulerAngles.Z / 2.0))
        sB = Math.Sin((eulerAngles.X / 2.0))
        cB = Math.Cos((eulerAngles.X / 2.0))

        Dim cHcA As Double
        cHcA = cH * cA
        Dim sHsA As Double
        sHsA = sH * sA
        Dim qW As Double
        ' qZ acts as the scalar part, and qW, qX, qY are the components along X, Y and Z. Together
        ' they match the usual yaw(Z)-pitch(Y)-roll(X) quaternion. For eulerAngles (0,0,90°):
        ' qW=0, qX=0, qY=0.7071, qZ=0.7071.
        qW = (sB * cHcA) - (cB * sHsA)

        Dim qX As Double
        qX = (cB * sH * cA) + (sB * cH * sA)

        Dim qY As Double
        qY = (cB * cH * sA) - (sB * sH * cA)

        Dim qZ As Double
        qZ = (cB * cHcA) + (sB * sHsA)

        Dim localMatrix As New Matrix4X4
        ' Entries 0–2 are the rotated X axis. With the (0,0,90°) example they become (0,1,0), so X
        ' is turned onto +Y. With (0,90°,0) they become (0,0,-1).
        localMatrix.SetIndexValue(0, (qZ * (qZ)) + (qW * (qW)) - (qX * (qX)) - (qY * (qY)))
        localMatrix.SetIndexValue(1, 2 * qW * qX + 2 * qZ * qY)
        localMatrix.SetIndexValue(2, 2 * qW * qY - 2 * qZ * qX)
        localMatrix.SetIndexValue(3, 0)

        ' Entries 4–6 are the rotated Y axis. In the Z-90° example they become (-1,0,0).
        localMatrix.SetIndexValue(4, 2 * qW * qX - 2 * qZ * qY)
        localMatrix.SetIndexValue(5, qZ * (qZ) - qW * (qW) + qX * (qX) - qY * (qY))
        localMatrix.SetIndexValue(6, 2 * qX * qY + 2 * qZ * qW)
        localMatrix.SetIndexValue(7, 0)

        ' Entries 8–10 are the rotated Z axis. In the Z-90° example they stay at (0,0,1).
        localMatrix.SetIndexValue(8, 2 * qW * qY + 2 * qZ * qX)
        localMatrix.SetIndexValue(9, 2 * qX * qY - 2 * qZ * qW)
        localMatrix.SetIndexValue(10, qZ * (qZ) - qW * (qW) - qX * (qX) + qY * (qY))
        localMatrix.SetIndexValue(11, 0)
        ' Translation sits in the fourth row, and entry 15 is the homogeneous 1. This is why the
        ' port code can read the placed position from Origin.
        localMatrix.SetIndexValue(12, translation.X)
        localMatrix.SetIndexValue(13, translation.Y)

        localMatrix.SetIndexValue(14, translation.Z)
        localMatrix.SetIndexValue(15, 1)

        Return localMatrix
    End Function

    ''' <summary>
    ''' Generates the Physical aspect geometry. Each part follows the same steps: build a local
    ''' matrix, reset the helper's active matrix, create a primitive, transform it, then store it
    ''' under a key. Each part is guarded by a size test, and a failed test leaves that output
    ''' unset. Later groups also compose the shared offset, cap and shift matrices.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim symbolGeomHelper As SymbolGeometryHelper
            Dim translation As Vector
            Dim eulerAngles As Vector

            Dim physGeom As Geometry3d
            Dim point3CurveOwner As BusinessObject
            Dim firstLine As Collection(Of Position)
            Dim point3Col As List(Of Position)

            ' One helper is reused for every primitive. Its active matrix is reset before each
            ' creation, so the previous part's placement never carries over and all positioning
            ' comes from Transform.
            symbolGeomHelper = New SymbolGeometryHelper

            'Physical Aspect
            Dim localMatrix As New Matrix4X4
            ' Group matrices that are filled further down and composed with the local matrices of
            ' the later parts.
            Dim offsetMatrix As New Matrix4X4
            Dim capMatrix As New Matrix4X4
            Dim shiftMatrix As New Matrix4X4
            Dim capMatrix2 As New Matrix4X4

            ' L/24 > 0 holds exactly when L > 0. With the default L of 0.174625 m, the bolt is
            ' 0.0072760 m long and BD/2 = 0.0043656 m in radius.
            If (DimENR_L.Value / (2.0 * 12) > 0) Then
                translation = New Vector(DimENR_BW.Value / 2, -DimENR_L.Value / (2.0 * 12), -DimENR_HB.Value / 2)
                ' 90° about Z. Per GetTransformationMatrix, this turns local X onto +Y.
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value / 2), (DimENR_L.Value / (2.0 * 12)))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt") = physGeom
            End If

            If (DimENR_L.Value / (2.0 * 12) > 0) Then
                ' Same cylinder as "Bolt" but at the diagonally opposite corner: x and z signs are
                ' both flipped (±BW/2, ∓HB/2).
                translation = New Vector(-DimENR_BW.Value / 2, -DimENR_L.Value / (2.0 * 12), DimENR_HB.Value / 2)
                eulerAngles = New Vector(0, 0, 90 * (Math.PI) / 180)
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value / 2), (DimENR_L.Value / (2.0 * 12)))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt2") = physGeom
            End If

            ' Rectangular block extruded BW*1.333/2 along X, 0.044439 m by default. The z
            ' translation simplifies to TH/2 - (TH-H)/4, and the profile spans ±(TH-H)/4. The
            ' block therefore runs from z = H/2 to TH/2, which is 0.06469 to 0.08573 m by default.
            If (DimENR_BW.Value * 1.333 / 2 > 0) Then
                translation = New Vector(-(DimENR_BW.Value * 1.333) / 2, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2 + DimENR_TH.Value)
                eulerAngles = New Vector(0, 0, 0)
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                firstLine = New Collection(Of Position)
                ' Five points trace a closed rectangle in the x=0 plane: y spans ±L/64 and z spans
                ' ±(TH-H)/4. The first point is repeated to close the loop.
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 32 / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 32 / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 32) / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                physGeom = New Projection3d(DirectCast(New LineString3d(firstLine), ICurve), New Vector(1.0, 0.0, 0.0), DimENR_BW.Value * 1.333 / 2, True)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("BoltPlacement") = physGeom
            End If

            If (DimENR_BW.Value * 1.333 / 2 > 0) Then
                ' Mirror of BoltPlacement. The z translation simplifies to (TH-H)/4 - TH/2, so
                ' this block spans z from -TH/2 to -H/2. Its x translation is 0 rather than
                ' -BW*1.333/2.
                translation = New Vector(0, -(DimENR_L.Value / 32) / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2 + DimENR_H.Value / 2 + (DimENR_TH.Value - DimENR_H.Value) / 2 - DimENR_TH.Value)
                eulerAngles = New Vector(0, 0, 0)
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                firstLine = New Collection(Of Position)
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 32 / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 32 / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 32) / 2, (DimENR_TH.Value - DimENR_H.Value) / 2 / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 32) / 2, -((DimENR_TH.Value - DimENR_H.Value) / 2) / 2, False))
                physGeom = New Projection3d(DirectCast(New LineString3d(firstLine), ICurve), New Vector(1.0, 0.0, 0.0), DimENR_BW.Value * 1.333 / 2, True)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("BoltPlacement2") = physGeom
            End If

            ' TH - H + H equals TH, so the hub is built whenever TH > 0. It is TH long with radius
            ' HU/2. It uses the same y offset (-HU/2) and the same 90° Y rotation as both cable
            ' ports, which sit at z = ±TH/2.
            If ((DimENR_TH.Value - DimENR_H.Value + DimENR_H.Value) > 0) Then
                translation = New Vector(0, -DimENR_HU.Value / (2.0), (DimENR_TH.Value - DimENR_H.Value + DimENR_H.Value) / (2.0))
                eulerAngles = New Vector(0, 90 * (Math.PI) / 180, 0)
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_HU.Value / 2), (DimENR_TH.Value - DimENR_H.Value + DimENR_H.Value))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Hub") = physGeom
            End If

            ' Shared x offset composed into every part from Body onward. With the defaults:
            ' -0.044439 - (0.1920875 - 0.088878)/14 = -0.051811 m.
            translation = New Vector(-(DimENR_BW.Value * 1.333) / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)

            ' Main body: profile y ±L/5, z ±H/2, extruded A along X. Both matrices are pure
            ' translations, so the x start is -0.044439 - 0.051811 = -0.09625 m. Adding A gives an
            ' end at 0.09584 m, so the body is nearly centred on x=0. Along y it spans -2L/5 to 0.
            If (DimENR_A.Value > 0) Then
                translation = New Vector(-(DimENR_BW.Value * 1.333) / 2, -(DimENR_L.Value / 2.5) / 2, 0)
                eulerAngles = New Vector(0, 0, 0)
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                ' Composing offsetMatrix here, and in every later part, shifts the whole group at
                ' once. Changing offsetMatrix therefore moves all of them.
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                firstLine = New Collection(Of Position)
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 2.5 / 2, -DimENR_H.Value / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 2.5 / 2, DimENR_H.Value / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 2.5) / 2, DimENR_H.Value / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 2.5) / 2, -DimENR_H.Value / 2, False))
                physGeom = New Projection3d(DirectCast(New LineString3d(firstLine), ICurve), New Vector(1.0, 0.0, 0.0), DimENR_A.Value, True)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Body") = physGeom
            End If

            ' Four small cylinders sit on the ±BW/2, ±H/2.4 corners at y = -L/2.5 - L/32. That is
            ' L/32 past the body's face at y = -L/2.5. Defaults: y = -0.075307, z = ±0.053909,
            ' radius BD*0.6 = 0.0052388, length 0.0054570 m.
            If (DimENR_L.Value / 32 > 0) Then
                translation = New Vector(DimENR_BW.Value / (2.0), -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, DimENR_H.Value / 2.4)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), (DimENR_L.Value / 32))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt3") = physGeom
            End If

            ' Corner (-BW/2, +H/2.4).
            If (DimENR_L.Value / 32 > 0) Then
                translation = New Vector(-DimENR_BW.Value / (2.0), -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, DimENR_H.Value / 2.4)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), (DimENR_L.Value / 32))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt4") = physGeom
            End If

            ' Corner (-BW/2, -H/2.4).
            If (DimENR_L.Value / 32 > 0) Then
                translation = New Vector(-DimENR_BW.Value / (2.0), -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, -DimENR_H.Value / 2.4)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), (DimENR_L.Value / 32))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt5") = physGeom
            End If

            ' Corner (+BW/2, -H/2.4).
            If (DimENR_L.Value / 32 > 0) Then
                translation = New Vector(DimENR_BW.Value / (2.0), -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, -DimENR_H.Value / 2.4)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), (DimENR_L.Value / 32))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt6") = physGeom
            End If

            ' Block just past the body face: y spans from -L/2.5 - L/7.2 to -L/2.5, which is
            ' -0.094103 to -0.06985 m by default. z spans ±H/3. It is extruded BW*1.333/1.3
            ' (0.068368 m) along X and starts at minus half that, so it is centred on x before the
            ' offset is added.
            If (DimENR_BW.Value * 1.333 / 1.3 > 0) Then
                translation = New Vector(-(DimENR_BW.Value * 1.333 / 1.3) / 2, -(DimENR_L.Value / 7.2) / 2 - DimENR_L.Value / 2.5, 0)
                eulerAngles = New Vector(0, 0, 0)
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                firstLine = New Collection(Of Position)
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 7.2) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 7.2 / 2, -(DimENR_H.Value / 1.5) / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 7.2 / 2, DimENR_H.Value / 1.5 / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 7.2) / 2, DimENR_H.Value / 1.5 / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 7.2) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                physGeom = New Projection3d(DirectCast(New LineString3d(firstLine), ICurve), New Vector(1.0, 0.0, 0.0), DimENR_BW.Value * 1.333 / 1.3, True)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Support") = physGeom
            End If

            ' Frame for the first cap group: tilted 45° about X. Defaults: y = 0.149225/4/1.42 -
            ' 0.174625 = -0.148353, and z = 0.088878/1.2/2.83 - TH/2 = -0.059554 m.
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix = GetTransformationMatrix(translation, eulerAngles)

            ' Radius equals half the Support width (0.034184 m) and length is HB/2.025 (0.073691
            ' m). The part is placed HB/4 along y inside the tilted cap frame.
            If (DimENR_HB.Value / 2.025 > 0) Then
                translation = New Vector(0, DimENR_HB.Value / 4, 0)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                ' The cap frame is composed before the group offset, so Body2, Cap and Hinge tilt
                ' and move together.
                localMatrix = capMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BW.Value * 1.333 / 1.3 / 2), DimENR_HB.Value / 2.025)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Body2") = physGeom
            End If

            ' Cap sits at the cap frame origin. Radius is BW*1.333/1.2/2 (0.037032 m) and length
            ' is HB/4 (0.037306 m).
            If (DimENR_HB.Value / 4 > 0) Then
                translation = New Vector(0, 0, 0)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = capMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BW.Value * 1.333 / 1.2 / 2), DimENR_HB.Value / 4)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Cap") = physGeom
            End If

            ' The hinge's z offset equals Body2's radius plus the hinge's own radius BD/2:
            ' 0.034184 + 0.004366 = 0.038550 m. It is shifted -x by half its length, 0.018516 m.
            If (DimENR_BW.Value * 1.333 / 1.2 / 2 > 0) Then
                translation = New Vector(-(DimENR_BW.Value * 1.333 / 1.2 / 2) / 2, DimENR_HB.Value / 4, DimENR_BW.Value * 1.333 / 1.3 / 2 + DimENR_BD.Value / 2)
                eulerAngles = New Vector(0, 0, 0)
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = capMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value / 2), (DimENR_BW.Value * 1.333 / 1.2 / 2))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Hinge") = physGeom
            End If

            ' Sideways shift for the second group, A/1.86 = 0.103273 m by default. Each part below
            ' repeats a first-group part with this shift composed in.
            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            shiftMatrix = GetTransformationMatrix(translation, eulerAngles)

            ' Same placement as Bolt6 (+BW/2, -H/2.4), moved by shiftMatrix.
            If (DimENR_L.Value / 32 > 0) Then
                translation = New Vector(DimENR_BW.Value / (2.0), -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, -DimENR_H.Value / 2.4)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = shiftMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), DimENR_L.Value / 32)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt10") = physGeom
            End If

            ' Copy of Bolt3 (+BW/2, +H/2.4) moved by shiftMatrix.
            If (DimENR_L.Value / 32 > 0) Then
                translation = New Vector(DimENR_BW.Value / (2.0), -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, DimENR_H.Value / 2.4)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = shiftMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), (DimENR_L.Value / 32))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt7") = physGeom
            End If

            ' Copy of Bolt4 (-BW/2, +H/2.4) moved by shiftMatrix.
            If (DimENR_L.Value / 32 > 0) Then
                translation = New Vector(-DimENR_BW.Value / (2.0), -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, DimENR_H.Value / 2.4)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = shiftMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), (DimENR_L.Value / 32))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt8") = physGeom
            End If

            ' Copy of Bolt5 (-BW/2, -H/2.4) moved by shiftMatrix.
            If (DimENR_L.Value / 32 > 0) Then
                translation = New Vector(-DimENR_BW.Value / (2.0), -DimENR_L.Value / 2.5 - DimENR_L.Value / 32, -DimENR_H.Value / 2.4)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = shiftMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value * 1.2 / 2), (DimENR_L.Value / 32))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Bolt9") = physGeom
            End If

            ' Copy of Support moved by shiftMatrix.
            If (DimENR_BW.Value * 1.333 / 1.3 > 0) Then
                translation = New Vector(-(DimENR_BW.Value * 1.333 / 1.3) / 2, -(DimENR_L.Value / 7.2) / 2 - DimENR_L.Value / 2.5, 0)
                eulerAngles = New Vector(0, 0, 0)
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = shiftMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)

                firstLine = New Collection(Of Position)
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 7.2) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 7.2 / 2, -(DimENR_H.Value / 1.5) / 2, False))
                firstLine.Add(New Position(0.0, DimENR_L.Value / 7.2 / 2, DimENR_H.Value / 1.5 / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 7.2) / 2, DimENR_H.Value / 1.5 / 2, False))
                firstLine.Add(New Position(0.0, -(DimENR_L.Value / 7.2) / 2, -(DimENR_H.Value / 1.5) / 2, False))
                physGeom = New Projection3d(DirectCast(New LineString3d(firstLine), ICurve), New Vector(1.0, 0.0, 0.0), DimENR_BW.Value * 1.333 / 1.3, True)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Support2") = physGeom
            End If

            ' Built from exactly the same translation and 45° tilt as capMatrix. The second cap
            ' group therefore differs from the first only by shiftMatrix.
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix2 = GetTransformationMatrix(translation, eulerAngles)

            ' Copy of Body2. The composition order is cap frame, then shift, then the group
            ' offset.
            If (DimENR_HB.Value / 2.025 > 0) Then
                translation = New Vector(0, DimENR_HB.Value / 4, 0)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = capMatrix2 * localMatrix
                localMatrix = shiftMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BW.Value * 1.333 / 1.3 / 2), DimENR_HB.Value / 2.025)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Body3") = physGeom
            End If

            ' Copy of Cap with the same cap, shift and offset composition.
            If (DimENR_HB.Value / 4 > 0) Then
                translation = New Vector(0, 0, 0)
                eulerAngles = New Vector(0, 0, (90 * (Math.PI) / 180))
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = capMatrix2 * localMatrix
                localMatrix = shiftMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BW.Value * 1.333 / 1.2 / 2), DimENR_HB.Value / 4)
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Cap2") = physGeom
            End If

            ' Copy of Hinge with the same cap, shift and offset composition.
            If (DimENR_BW.Value * 1.333 / 1.2 / 2 > 0) Then
                translation = New Vector(-(DimENR_BW.Value * 1.333 / 1.2 / 2) / 2, DimENR_HB.Value / 4, DimENR_BW.Value * 1.333 / 1.3 / 2 + DimENR_BD.Value / 2)
                eulerAngles = New Vector(0, 0, 0)
                localMatrix = GetTransformationMatrix(translation, eulerAngles)
                localMatrix = capMatrix2 * localMatrix
                localMatrix = shiftMatrix * localMatrix
                localMatrix = offsetMatrix * localMatrix
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                physGeom = symbolGeomHelper.CreateCylinder(OccurrenceConnection, (DimENR_BD.Value / 2), (DimENR_BW.Value * 1.333 / 1.2 / 2))
                physGeom.Transform(localMatrix)
                SimplePhysical.Outputs("Hinge2") = physGeom
            End If

            translation = New Vector(-(DimENR_BW.Value * 1.333) / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            shiftMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix2 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(-(DimENR_BW.Value * 1.333) / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            shiftMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix2 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(-(DimENR_BW.Value * 1.333) / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            shiftMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix2 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(-(DimENR_BW.Value * 1.333) / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            shiftMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix2 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(-(DimENR_BW.Value * 1.333) / 2 - (DimENR_A.Value - DimENR_BW.Value * 1.333) / 14, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            offsetMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(DimENR_A.Value / 1.86, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            shiftMatrix = GetTransformationMatrix(translation, eulerAngles)
            translation = New Vector(0, DimENR_HB.Value / 4 / 1.42 - DimENR_L.Value, DimENR_BW.Value * 1.333 / 1.2 / 2.83 - DimENR_H.Value / 2 - (DimENR_TH.Value - DimENR_H.Value) / 2)
            eulerAngles = New Vector(45 * (Math.PI) / 180, 0, 0)
            capMatrix2 = GetTransformationMatrix(translation, eulerAngles)
        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace. Any outputs
            ' already stored earlier in this method remain in place.
            Throw
        End Try
    End Sub

    Public Overrides Sub EvaluateAssembly()
        ' Runs each time the assembly is evaluated. The datum point is handled first, then the two
        ' cable ports, then the weight/CG hook.
        Try
            'Setting Equipment member to the current occurance
            _equipment = DirectCast(Me.Occurrence, Equipment)

            'Add or remove Datum Point based on Assembly Resolver configurable option settings.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    ' Re-evaluation runs only while the system still controls the output. Once a
                    ' user has taken control, its placement is left alone.
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' An output can be deleted on its own only while the user controls its behaviour.
                ' If a user has deleted an output, the whole block is skipped and it is never
                ' recreated.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same create-or-refresh rule as DatumPoint1, applied to the first cable port.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Same create-or-refresh rule, applied to the second cable port.
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            'Invoke the CustomWeightCG method
            ' ICustomWeightCG implementation Method call
            EvaluateWeightCG(Me.Occurrence)
        Catch e As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds port index 1 on the current equipment with that equipment's part number. It then
    ''' places the port immediately, so a new port has its location and normal before it is
    ''' returned.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim port As CablePort

        ' Reads _equipment, so this only works after EvaluateAssembly has assigned it.
        port = New CablePort(Me._equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        CreateCablePort1 = port

        ' Called after the return value is set. Placement is shared with the refresh path in
        ' EvaluateAssembly, so both paths give the same result.
        EvaluateCablePort1(port)
    End Function

    ''' <summary>
    ''' Places port 1 at (0, -HU/2, -TH/2) in symbol coordinates, because -H/2 - (TH-H)/2 reduces to
    ''' -TH/2. Defaults give (0, -0.00635, -0.085725). The point is then carried through the
    ''' equipment's matrix.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal BusinessObject As BusinessObject)
        Dim port As CablePort
        Dim translation As Vector
        Dim eulerAngles As Vector
        Dim partMatrix As Matrix4X4
        Dim portMatrix As Matrix4X4

        'Cast to concrete type
        port = DirectCast(BusinessObject, CablePort)

        ' Direction placement is set on every evaluation, not only on creation.
        port.PortConstraint.PortPlacementType = PortPlacementType.Direction

        translation = New Vector(0, -DimENR_HU.Value / (2.0), -(DimENR_H.Value) / 2 - (DimENR_TH.Value - DimENR_H.Value) / (2.0))
        ' A 90° Y rotation makes the local X axis (0,0,-1), per GetTransformationMatrix. That axis
        ' becomes the port normal below.
        eulerAngles = New Vector(0, 90 * (Math.PI) / 180, 0)
        portMatrix = GetTransformationMatrix(translation, eulerAngles)

        ' Combining with the equipment matrix makes the port follow the equipment's own placement,
        ' instead of staying at symbol-local coordinates.
        partMatrix = _equipment.Matrix * portMatrix

        ' The location comes from the combined matrix's origin and the normal from its X axis, so
        ' both update whenever the equipment or the inputs change.
        port.Location = partMatrix.Origin
        port.NormalVector = partMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Same construction as CreateCablePort1, but for port index 2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim port As CablePort

        port = New CablePort(Me._equipment.Part.PartNumber, 2, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort2.Output
        CreateCablePort2 = port

        EvaluateCablePort2(port)
    End Function

    ''' <summary>
    ''' Mirror of EvaluateCablePort1 at z = +TH/2, so defaults give (0, -0.00635, 0.085725). It uses
    ''' the same 90° Y rotation, so both ports get the same normal direction.
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal BusinessObject As BusinessObject)
        Dim port As CablePort
        Dim translation As Vector
        Dim eulerAngles As Vector
        Dim partMatrix As Matrix4X4
        Dim portMatrix As Matrix4X4

        'Cast to concrete type
        port = DirectCast(BusinessObject, CablePort)

        port.PortConstraint.PortPlacementType = PortPlacementType.Direction

        translation = New Vector(0, -DimENR_HU.Value / (2.0), (DimENR_H.Value) / 2 + (DimENR_TH.Value - DimENR_H.Value) / (2.0))
        eulerAngles = New Vector(0, (90 * (Math.PI) / 180), 0)
        portMatrix = GetTransformationMatrix(translation, eulerAngles)

        partMatrix = _equipment.Matrix * portMatrix

        port.Location = partMatrix.Origin
        port.NormalVector = partMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum shape at the origin in the Graphical aspect along the primary axis. It
    ''' then runs the evaluate step so creation and refresh share one placement rule.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim datumPoint As GenericShape
        Dim location As Position

        location = New Position(0, 0, 0)

        datumPoint = CreateDatumShape("DatumPoint1", AspectID.Graphical, AxisDirection.Primary, location, False)

        CreateDatumPoint1 = datumPoint

        EvaluateDatumPoint1(datumPoint)
    End Function

    ''' <summary>
    ''' Pins the datum point to the parent origin on every evaluation. Any later input change leaves
    ''' it at (0,0,0) relative to the equipment.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal BusinessObject As BusinessObject)
        Dim datumPoint As GenericShape
        Dim location As Position

        'Cast to Concrete Type
        datumPoint = DirectCast(BusinessObject, GenericShape)
        ' Calculate Location
        location = New Position(0, 0, 0)

        SetChildPositonRelativeToParent(datumPoint, location)
    End Sub

    ''' <summary>
    ''' Returns Math.Atan(d) in radians, within (-π/2, π/2).
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        ' ArcTangent : replacement for VBA Atn fn.
        Return Math.Atan(d)
    End Function

    'ICustomWeightCG#EvaluateWeightCG
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
