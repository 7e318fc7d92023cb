' Builds the SimplePhysical graphic of an equipment symbol from seven catalog dimensions (A to G)
' and keeps one datum-point output in step with the occurrence. ConstructOutputs makes each shape
' in local coordinates, places it with a matrix from GetTransformationMatrix (rotate by Euler
' angles, then translate) and stores it under a fixed output name. The cover parts and the filter
' parts are also composed with the shared frames transformMatrix_x and transformMatrix_y, so each
' group tilts and moves as one. EvaluateAssembly casts the occurrence to Equipment, then creates
' or repositions DatumPoint1 at the origin unless the user deleted it or controls it, and finally
' calls EvaluateWeightCG. Every size and offset is a fixed fraction or sum of the inputs, so
' changing one input moves every part built from it.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Math

Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' Most outputs in ConstructOutputs are added only when a size guard is positive, so the set of
''' outputs produced can vary with the input values.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class FSQC3
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Set from Occurrence on every EvaluateAssembly call; CType throws InvalidCastException if the
    ''' occurrence is not an Equipment.
    ''' </summary>
    Private _equipment As Equipment

#Region "Input Physical Aspect Declarations"

    ' NOTES: 
    ' The InputCatalogPart is required to obtain the Catalog Part number 
    ' The Part Data Basis value is used for a fundamental sizing parameter
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' A is used only in the Z offset of the filter frame (transformMatrix_y), where it is
    ''' subtracted. The last attribute argument is the default, and the worked numbers in the
    ''' comments below use these defaults.
    ''' </summary>
    <InputDouble(2, "DimFSQC_A", "A", 0.4826)> Public DimFSQC_A As InputDouble
    ''' <summary>
    ''' B sets the X spacing of the four bolts (plus or minus B/2), the block sizes (B/6 deep along
    ''' X, B/3 tall in Z) and two of the filter lengths.
    ''' </summary>
    <InputDouble(3, "DimFSQC_B", "B", 0.1825625)> Public DimFSQC_B As InputDouble
    ''' <summary>
    ''' C sets the bolt radius C/2 and length C/1.5 (defaults 0.0055563 and 0.0074083), the block
    ''' thickness C/2 in Y and the 1.5·C length of two filter pieces.
    ''' </summary>
    <InputDouble(4, "DimFSQC_C", "C", 0.0111125)> Public DimFSQC_C As InputDouble
    ''' <summary>
    ''' D scales the body profile in Y, the cover thicknesses (D/10, D/20), both frame translations
    ''' and every filter radius.
    ''' </summary>
    <InputDouble(5, "DimFSQC_D", "D", 0.2667)> Public DimFSQC_D As InputDouble
    ''' <summary>
    ''' E sets the bolts' Z spacing (plus or minus E/2) and the outer Z edge of the blocks (plus or
    ''' minus E/1.9).
    ''' </summary>
    <InputDouble(6, "DimFSQC_E", "E", 0.3794125)> Public DimFSQC_E As InputDouble
    ''' <summary>
    ''' F is the body width along X. Divided by 1.1, 1.02 and 1.35 it gives the diameters of the
    ''' three cover parts, and the body is skipped when F is not positive.
    ''' </summary>
    <InputDouble(7, "DimFSQC_F", "F", 0.2286)> Public DimFSQC_F As InputDouble
    ''' <summary>
    ''' G is the body height. The profile runs from Z = 0 to G and is then shifted down by G/2, so
    ''' with the default the body spans Z from -0.174625 to 0.174625.
    ''' </summary>
    <InputDouble(8, "DimFSQC_G", "G", 0.34925)> Public DimFSQC_G As InputDouble


#End Region

#Region "Output Physical Aspect Declarations"
    ''' <summary>
    ''' EvaluateAssembly fills this output on the first run and afterwards keeps it at the origin
    ''' while the user does not control it.
    ''' </summary>
    <AssemblyOutputAttribute(1, "DatumPoint1"), CustomPropertyManagementAttribute("IJUADATUMSHAPE")> _
    Public DatumPoint1 As AssemblyOutput

#End Region

#Region "Define Aspects "
    ''' <summary>
    ''' ConstructOutputs stores every shape in this aspect's Outputs under a string name, so each
    ''' name there is assigned once per run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Flat snapshot of a PipePortDef: the constructor reads each property once into a field.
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
        Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take the combined projection/socket-offset and
            ' seating/groove/socket-depth values only when TerminationClass is 5, and are 0 for
            ' any other class. FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth
            ' keep the raw values for every class.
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
            ' The NPD object is split into its numeric Size and its Units string.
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

#End Region
    ''' <summary>
    ''' Builds a 4x4 placement from Euler angles in radians (X, Y, Z) and a translation by going
    ''' through a unit quaternion. It has no declared return type, so it returns Object, and callers
    ''' assign the result to Matrix4X4 variables by implicit conversion.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Get the sine and cosine of the angles
        Dim sinAy As Double = Math.Sin(eulerAngles.Y / 2)
        ' Quaternion components are built from the sine and cosine of half of each angle, hence
        ' the division by 2 on all three axes.
        Dim cosAy As Double = Math.Cos(eulerAngles.Y / 2)

        Dim sinAz As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosAz As Double = Math.Cos(eulerAngles.Z / 2)

        Dim sinAx As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosAx As Double = Math.Cos(eulerAngles.X / 2)

        ' Get the quaternion values
        Dim cosAyAz As Double = cosAy * cosAz
        Dim sinAySinAz As Double = sinAy * sinAz

        ' These are the standard products for rotating about fixed X first, then Y, then Z (R =
        ' Rz·Ry·Rx). With all angles zero they give qx = qy = qz = 0 and qw = 1, so the rotation
        ' part is the identity.
        Dim qx As Double = sinAx * cosAyAz - cosAx * sinAySinAz
        Dim qy As Double = cosAx * sinAy * cosAz + sinAx * cosAy * sinAz
        Dim qz As Double = cosAx * cosAy * sinAz - sinAx * sinAy * cosAz
        Dim qw As Double = cosAx * cosAyAz + sinAx * sinAySinAz

        Dim eulerAnglesTransformationMatrix = New Matrix4X4()

        ' Indices 0–2, 4–6 and 8–10 receive the images of the X, Y and Z axes, and 3, 7 and 11 are
        ' zero. Example: angles (0, 0, -PI/2) give qw = 0.7071 and qz = -0.7071, so 0–2 become (0,
        ' -1, 0) and 4–6 become (1, 0, 0), mapping X to -Y and Y to +X. Angles (0, PI/2, 0) map X
        ' to (0, 0, -1) and Z to (1, 0, 0).
        eulerAnglesTransformationMatrix.SetIndexValue(0, qw * qw + qx * qx - qy * qy - qz * qz)
        eulerAnglesTransformationMatrix.SetIndexValue(1, 2 * qx * qy + 2 * qw * qz)
        eulerAnglesTransformationMatrix.SetIndexValue(2, 2 * qx * qz - 2 * qw * qy)
        eulerAnglesTransformationMatrix.SetIndexValue(3, 0)
        eulerAnglesTransformationMatrix.SetIndexValue(4, 2 * qx * qy - 2 * qw * qz)
        eulerAnglesTransformationMatrix.SetIndexValue(5, qw * qw - qx * qx + qy * qy - qz * qz)
        eulerAnglesTransformationMatrix.SetIndexValue(6, 2 * qy * qz + 2 * qw * qx)
        eulerAnglesTransformationMatrix.SetIndexValue(7, 0)
        eulerAnglesTransformationMatrix.SetIndexValue(8, 2 * qx * qz + 2 * qw * qy)
        eulerAnglesTransformationMatrix.SetIndexValue(9, 2 * qy * qz - 2 * qw * qx)
        eulerAnglesTransformationMatrix.SetIndexValue(10, qw * qw - qx * qx - qy * qy + qz * qz)
        eulerAnglesTransformationMatrix.SetIndexValue(11, 0)
        ' The translation goes in 12–14 with 15 set to 1, so a point is first rotated about the
        ' local origin and then moved by the translation.
        eulerAnglesTransformationMatrix.SetIndexValue(12, translation.X)
        eulerAnglesTransformationMatrix.SetIndexValue(13, translation.Y)
        eulerAnglesTransformationMatrix.SetIndexValue(14, translation.Z)
        eulerAnglesTransformationMatrix.SetIndexValue(15, 1)

        Return eulerAnglesTransformationMatrix

    End Function

    '''Evaluate the equipment symbol outputs
    Protected Overrides Sub ConstructOutputs()

        Dim oSymbolGeometryHelper As SymbolGeometryHelper
        Dim position As Vector
        Dim eulerAngle As Vector
        Dim oControlPoint As ControlPoint
        Dim Geom3D As Geometry3d
        Dim oBusinessObject As BusinessObject
        Dim pointList As List(Of Position)
        Dim fCoords As Collection(Of Position)
        Dim oCoords As Collection(Of Position)

        ' The Catch block rethrows with a bare Throw, which keeps the original stack trace.
        Try
            ' Set the output for this routine.
            oSymbolGeometryHelper = New SymbolGeometryHelper

            ' transformMatrix is reused for every part. transformMatrix_x and transformMatrix_y
            ' are the shared tilted frames for the cover group and the filter group.
            Dim transformMatrix As New Matrix4X4
            Dim transformMatrix_x As New Matrix4X4
            Dim transformMatrix_y As New Matrix4X4

            ' Body is a closed profile in the YZ plane swept along X. With the defaults the (Y, Z)
            ' points are (0, 0), (-0.0762, 0), (-0.23395, 0.034925), (-0.12473, 0.34925) and (0,
            ' 0.34925). The translation (-F/2, 0, -G/2) = (-0.1143, 0, -0.174625) centres the body
            ' on the origin in X and Z.
            If (DimFSQC_F.Value > 0) Then
                position = New Vector(-DimFSQC_F.Value / 2, 0, -DimFSQC_G.Value / 2)
                eulerAngle = New Vector(0, 0, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)

                ' Resets the helper to a freshly constructed matrix before each part so that no
                ' earlier placement carries over. The actual placement comes from the Transform
                ' call made after the shape is created.
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                fCoords = New Collection(Of Position)
                fCoords.Add(New Position(0, 0, 0))
                fCoords.Add(New Position(0, -DimFSQC_D.Value / 3.5, 0))
                fCoords.Add(New Position(0, -DimFSQC_D.Value / 1.14, DimFSQC_G.Value / 10))
                fCoords.Add(New Position(0, -DimFSQC_G.Value / 2.8, DimFSQC_G.Value))
                fCoords.Add(New Position(0, 0, DimFSQC_G.Value))
                ' Repeating the first point closes the profile before it is swept.
                fCoords.Add(New Position(0, 0, 0))
                ' Sweeps the profile along +X for length F, so before the transform the body spans
                ' X from 0 to F.
                Geom3D = New Projection3d(New LineString3d(fCoords), New Vector(1, 0, 0), DimFSQC_F.Value, True)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Body") = Geom3D
            End If

            ' Four bolt cylinders of radius C/2 and length C/1.5 are placed at (plus or minus B/2,
            ' 0, plus or minus E/2); the guard C/1.5 > 0 is the same as C > 0. With the defaults
            ' the centres sit at X = ±0.0912813 and Z = ±0.1897063.
            If ((DimFSQC_C.Value / 1.5) > 0) Then
                position = New Vector(DimFSQC_B.Value / 2, 0, DimFSQC_E.Value / 2)
                ' The -PI/2 turn about Z maps whatever lies along local X onto -Y.
                eulerAngle = New Vector(0, 0, -PI / 2)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_C.Value / 1.5)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Bolt") = Geom3D
            End If

            If ((DimFSQC_C.Value / 1.5) > 0) Then
                position = New Vector(-DimFSQC_B.Value / 2, 0, DimFSQC_E.Value / 2)
                eulerAngle = New Vector(0, 0, -PI / 2)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_C.Value / 1.5)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Bolt2") = Geom3D
            End If

            If ((DimFSQC_C.Value / 1.5) > 0) Then
                position = New Vector(-DimFSQC_B.Value / 2, 0, -DimFSQC_E.Value / 2)
                eulerAngle = New Vector(0, 0, -PI / 2)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_C.Value / 1.5)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Bolt3") = Geom3D
            End If

            If ((DimFSQC_C.Value / 1.5) > 0) Then
                position = New Vector(DimFSQC_B.Value / 2, 0, -DimFSQC_E.Value / 2)
                eulerAngle = New Vector(0, 0, -PI / 2)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_C.Value / 2, DimFSQC_C.Value / 1.5)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Bolt4") = Geom3D
            End If

            ' Four blocks, one beside each bolt position, are built from a rectangle in the YZ
            ' plane (C/2 in Y by B/3 in Z) swept B/6 along X. Note that the half-height (B/3)/2
            ' equals the sweep length B/6.
            If ((DimFSQC_B.Value / 6) > 0) Then
                ' The X offset B/2 - B/12 centres the B/6 sweep on X = B/2. The Y offset -C/4
                ' moves the profile from ±C/4 to the range -C/2 to 0. The Z offset E/1.9 - B/6
                ' puts the top edge at E/1.9. With the defaults X runs 0.0760677 to 0.1064948 and
                ' Z runs 0.1388366 to 0.1996908.
                position = New Vector(-(DimFSQC_B.Value / 6) / 2 + DimFSQC_B.Value / 2, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2 + DimFSQC_E.Value / 1.9)
                eulerAngle = New Vector(0, 0, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                fCoords = New Collection(Of Position)
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, (DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, (DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2, False))
                ' The fifth point repeats the first to close the rectangle.
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))

                ' The sweep length B/6 is 0.0304271 with the default B.
                Geom3D = New Projection3d(New LineString3d(fCoords), New Vector(1, 0, 0), DimFSQC_B.Value / 6, True)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("BoltPlacement") = Geom3D
            End If

            If ((DimFSQC_B.Value / 6) > 0) Then
                ' Same block as above, but the X offset -B/2 - B/12 centres it on X = -B/2.
                position = New Vector(-(DimFSQC_B.Value / 6) / 2 - DimFSQC_B.Value / 2, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2 + DimFSQC_E.Value / 1.9)
                eulerAngle = New Vector(0, 0, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                fCoords = New Collection(Of Position)
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, (DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, (DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))

                Geom3D = New Projection3d(New LineString3d(fCoords), New Vector(1, 0, 0), DimFSQC_B.Value / 6, True)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("BoltPlacement2") = Geom3D
            End If

            If ((DimFSQC_B.Value / 6) > 0) Then
                ' Blocks 3 and 4 mirror blocks 1 and 2 in Z. The offset B/6 - E/1.9 puts the
                ' bottom edge at -E/1.9 and the top edge at B/3 - E/1.9, which is -0.1996908 to
                ' -0.1388366 with the defaults.
                position = New Vector(-(DimFSQC_B.Value / 6) / 2 - DimFSQC_B.Value / 2, -(DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2 - DimFSQC_E.Value / 1.9)
                eulerAngle = New Vector(0, 0, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                fCoords = New Collection(Of Position)
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, (DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, (DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))

                Geom3D = New Projection3d(New LineString3d(fCoords), New Vector(1, 0, 0), DimFSQC_B.Value / 6, True)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("BoltPlacement3") = Geom3D
            End If

            If ((DimFSQC_B.Value / 6) > 0) Then
                position = New Vector(-(DimFSQC_B.Value / 6) / 2 + DimFSQC_B.Value / 2, -(DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2 - DimFSQC_E.Value / 1.9)
                eulerAngle = New Vector(0, 0, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                fCoords = New Collection(Of Position)
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, (DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, (DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, (DimFSQC_B.Value / 3) / 2, False))
                fCoords.Add(New Position(0, -(DimFSQC_C.Value / 2) / 2, -(DimFSQC_B.Value / 3) / 2, False))

                Geom3D = New Projection3d(New LineString3d(fCoords), New Vector(1, 0, 0), DimFSQC_B.Value / 6, True)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("BoltPlacement4") = Geom3D
            End If

            ' Shared frame for the cover group: tilt about X by the given angle, then move by (0,
            ' D/3.59 - D, -D/12). With the defaults the move is (0, -0.1924100, -0.022225).
            position = New Vector(0, DimFSQC_D.Value / 3.59 - DimFSQC_D.Value, -DimFSQC_D.Value / 12)
            eulerAngle = New Vector(-0.33161255787892263, 0, 0)
            transformMatrix_x = GetTransformationMatrix(position, eulerAngle)

            If ((DimFSQC_D.Value / 10) > 0) Then
                position = New Vector(0, 0, 0)
                eulerAngle = New Vector(0, 0, -PI / 2)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)
                ' Composing the part's own placement with transformMatrix_x keeps the cover parts'
                ' relative layout fixed, so they all tilt and move together when the frame
                ' changes.
                transformMatrix = transformMatrix_x * transformMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' Cover radius F/1.1/2 (default 0.1039091) and length D/10 (0.02667).
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_F.Value / 1.1 / 2, DimFSQC_D.Value / 10)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Cover") = Geom3D
            End If

            ' Cover2 starts at Y = -D/10, which is exactly the first cover's length, so the two
            ' pieces butt end to end. It is D/20 long (0.013335) with radius F/1.02/2 (0.1120588).
            If ((DimFSQC_D.Value / 10 / 2) > 0) Then
                position = New Vector(0, -DimFSQC_D.Value / 10, 0)
                eulerAngle = New Vector(0, 0, -PI / 2)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)
                transformMatrix = transformMatrix_x * transformMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_F.Value / 1.02 / 2, DimFSQC_D.Value / 10 / 2)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Cover2") = Geom3D
            End If

            Dim isConvex As Boolean = True

            ' Cover3 has no guard, so it is always created. Its offset -(D/20 + D/10), which is
            ' -0.040005 with the defaults, is the far end of Cover2, so the dish continues the
            ' same stack.
            position = New Vector(0, -(DimFSQC_D.Value / 10) / 2 - DimFSQC_D.Value / 10, 0)
            eulerAngle = New Vector(0, 0, -PI / 2)
            transformMatrix = GetTransformationMatrix(position, eulerAngle)
            transformMatrix = transformMatrix_x * transformMatrix

            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            ' Elliptical dish with radius F/1.35/2 (default 0.0846667); both remaining sizes are
            ' D/15 (0.01778).
            Geom3D = oSymbolGeometryHelper.CreateEllipticalDish(Me.OccurrenceConnection, DimFSQC_F.Value / 1.35 / 2, DimFSQC_D.Value / 10 / 1.5, DimFSQC_D.Value / 10 / 1.5)
            Geom3D.Transform(transformMatrix)
            SimplePhysical.Outputs("Cover3") = Geom3D


            ' Shared frame for the filter group: tilt about X by its own angle and move by (0,
            ' -D/1.7, Z). With the defaults Z = B/4 - C/2 + B/3 + 4.605·C + G/2 - A = 0.0456406 -
            ' 0.0055563 + 0.0608542 + 0.0511731 + 0.174625 - 0.4826 = -0.1558634, and -D/1.7 =
            ' -0.1568824.
            position = New Vector(0, -DimFSQC_D.Value / 1.7, DimFSQC_B.Value / 4 - DimFSQC_C.Value / 2 + DimFSQC_B.Value / 3 + DimFSQC_C.Value * 1.5 * 3.07 + DimFSQC_G.Value / 2 - DimFSQC_A.Value)
            eulerAngle = New Vector(-0.20943951023931956, 0, 0)
            transformMatrix_y = GetTransformationMatrix(position, eulerAngle)

            If ((DimFSQC_B.Value / 3.95) > 0) Then
                ' Each filter piece is turned PI/2 about Y, which maps local X onto -Z. Each start
                ' offset equals the previous start minus the previous length. Filter starts at
                ' -(B/4 - B/3.95) with length B/3.95, so Filter2 starts at -B/4, Filter3 at -(B/4
                ' + C/2), Filter4 at -(B/4 + C/2 + B/3), and Filter5 1.5·C further on.
                position = New Vector(0, 0, -(DimFSQC_B.Value / 4 - DimFSQC_B.Value / 3.95))
                eulerAngle = New Vector(0, PI / 2, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)
                transformMatrix = transformMatrix_y * transformMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' Radius D/2.2/2 (default 0.0606136) and length B/3.95 (0.0462184).
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_D.Value / 2.2 / 2, DimFSQC_B.Value / 3.95)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Filter") = Geom3D
            End If

            ' Filter2 is the widest filter piece, with radius D/4 (default 0.066675), but it is
            ' only C/2 long.
            If ((DimFSQC_C.Value / 2) > 0) Then
                position = New Vector(0, 0, -DimFSQC_B.Value / 4)
                eulerAngle = New Vector(0, PI / 2, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)
                transformMatrix = transformMatrix_y * transformMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_D.Value / 2 / 2, DimFSQC_C.Value / 2)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Filter2") = Geom3D
            End If

            ' Filter3 reuses Filter's radius D/4.4 over a length of B/3 (default 0.0608542).
            If ((DimFSQC_B.Value / 3) > 0) Then
                position = New Vector(0, 0, -(DimFSQC_B.Value / 4 + DimFSQC_C.Value / 2))
                eulerAngle = New Vector(0, PI / 2, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)
                transformMatrix = transformMatrix_y * transformMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_D.Value / 2.2 / 2, DimFSQC_B.Value / 3)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Filter3") = Geom3D
            End If

            ' Filter4 and Filter5 are each 1.5·C long (default 0.0166688), with radii D/7 and
            ' D/5.6 (0.0381 and 0.047625).
            If (DimFSQC_C.Value * 1.5) > 0 Then
                position = New Vector(0, 0, -(DimFSQC_B.Value / 4 + DimFSQC_C.Value / 2 + DimFSQC_B.Value / 3))
                eulerAngle = New Vector(0, PI / 2, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)
                transformMatrix = transformMatrix_y * transformMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_D.Value / 3.5 / 2, DimFSQC_C.Value * 1.5)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Filter4") = Geom3D
            End If

            If ((DimFSQC_C.Value * 1.5) > 0) Then
                position = New Vector(0, 0, -DimFSQC_B.Value / 4 - DimFSQC_C.Value / 2 - DimFSQC_B.Value / 3 - DimFSQC_C.Value * 1.5)
                eulerAngle = New Vector(0, PI / 2, 0)
                transformMatrix = GetTransformationMatrix(position, eulerAngle)
                transformMatrix = transformMatrix_y * transformMatrix

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Geom3D = oSymbolGeometryHelper.CreateCylinder(Me.OccurrenceConnection, DimFSQC_D.Value / 2.8 / 2, DimFSQC_C.Value * 1.5)
                Geom3D.Transform(transformMatrix)
                SimplePhysical.Outputs("Filter5") = Geom3D
            End If

            position = New Vector(0, DimFSQC_D.Value / 3.59 - DimFSQC_D.Value, -DimFSQC_D.Value / 12)
            eulerAngle = New Vector(-0.33161255787892263, 0, 0)
            transformMatrix_x = GetTransformationMatrix(position, eulerAngle)

            position = New Vector(0, -DimFSQC_D.Value / 1.7, DimFSQC_B.Value / 4 - DimFSQC_C.Value / 2 + DimFSQC_B.Value / 3 + DimFSQC_C.Value * 1.5 * 3.07 + DimFSQC_G.Value / 2 - DimFSQC_A.Value)
            eulerAngle = New Vector(-0.20943951023931956, 0, 0)
            transformMatrix_y = GetTransformationMatrix(position, eulerAngle)

            position = New Vector(0, DimFSQC_D.Value / 3.59 - DimFSQC_D.Value, -DimFSQC_D.Value / 12)
            eulerAngle = New Vector(-0.33161255787892263, 0, 0)
            transformMatrix_x = GetTransformationMatrix(position, eulerAngle)

            position = New Vector(0, -DimFSQC_D.Value / 1.7, DimFSQC_B.Value / 4 - DimFSQC_C.Value / 2 + DimFSQC_B.Value / 3 + DimFSQC_C.Value * 1.5 * 3.07 + DimFSQC_G.Value / 2 - DimFSQC_A.Value)
            eulerAngle = New Vector(-0.20943951023931956, 0, 0)
            transformMatrix_y = GetTransformationMatrix(position, eulerAngle)

            position = New Vector(0, DimFSQC_D.Value / 3.59 - DimFSQC_D.Value, -DimFSQC_D.Value / 12)
            eulerAngle = New Vector(-0.33161255787892263, 0, 0)
            transformMatrix_x = GetTransformationMatrix(position, eulerAngle)

            position = New Vector(0, -DimFSQC_D.Value / 1.7, DimFSQC_B.Value / 4 - DimFSQC_C.Value / 2 + DimFSQC_B.Value / 3 + DimFSQC_C.Value * 1.5 * 3.07 + DimFSQC_G.Value / 2 - DimFSQC_A.Value)
            eulerAngle = New Vector(-0.20943951023931956, 0, 0)
            transformMatrix_y = GetTransformationMatrix(position, eulerAngle)

            position = New Vector(0, DimFSQC_D.Value / 3.59 - DimFSQC_D.Value, -DimFSQC_D.Value / 12)
            eulerAngle = New Vector(-0.33161255787892263, 0, 0)
            transformMatrix_x = GetTransformationMatrix(position, eulerAngle)

            position = New Vector(0, -DimFSQC_D.Value / 1.7, DimFSQC_B.Value / 4 - DimFSQC_C.Value / 2 + DimFSQC_B.Value / 3 + DimFSQC_C.Value * 1.5 * 3.07 + DimFSQC_G.Value / 2 - DimFSQC_A.Value)
            eulerAngle = New Vector(-0.20943951023931956, 0, 0)
            transformMatrix_y = GetTransformationMatrix(position, eulerAngle)

            position = New Vector(0, DimFSQC_D.Value / 3.59 - DimFSQC_D.Value, -DimFSQC_D.Value / 12)
            eulerAngle = New Vector(-0.33161255787892263, 0, 0)
            transformMatrix_x = GetTransformationMatrix(position, eulerAngle)

            position = New Vector(0, -DimFSQC_D.Value / 1.7, DimFSQC_B.Value / 4 - DimFSQC_C.Value / 2 + DimFSQC_B.Value / 3 + DimFSQC_C.Value * 1.5 * 3.07 + DimFSQC_G.Value / 2 - DimFSQC_A.Value)
            eulerAngle = New Vector(-0.20943951023931956, 0, 0)
            transformMatrix_y = GetTransformationMatrix(position, eulerAngle)


        Catch ex As Exception
            Throw
        End Try
    End Sub

    '''Evaluate this symbol.
    Public Overrides Sub EvaluateAssembly()
        ' Errors are rethrown unchanged with a bare Throw, so the original stack trace is kept.
        Try
            'Update the equipment if it is still valid
            _equipment = CType(Occurrence, Equipment)

            ' A datum point the user has deleted is left alone. Otherwise it is created on the
            ' first run, or put back at the origin on later runs unless the user controls its
            ' behaviour.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' After either branch, CanDeleteIndependently is set from
                ' IsBehaviorControlledByUser, so the point can be deleted on its own only while
                ' the user controls it.
                If DatumPoint1.Output Is Nothing Then
                    ' There is no datum point, create one anyway
                    DatumPoint1.Output = CreateDatumPoint1()
                    ' Create is only done once, next time user will have to possibility to delete it
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' datum point was not deleted by user
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Runs after the datum point is handled, passing the occurrence to this class's
            ' ICustomWeightCG implementation.
            EvaluateWeightCG(Occurrence) 'Call method to update the Weight and CG for the part

        Catch ex As System.Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Creates the datum shape in the Maintenance aspect at the origin with X as its axis direction
    ''' and returns it through the function-name variable. It then calls EvaluateDatumPoint1, so a
    ''' new point is placed the same way as an existing one.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject

        Dim position As New Position(0, 0, 0)
        Dim datumShape As GenericShape
        datumShape = CreateDatumShape("DatumPoint1", AspectID.Maintenance, AxisDirection.X, position, False)
        CreateDatumPoint1 = datumShape

        EvaluateDatumPoint1(CreateDatumPoint1)

    End Function

    ''' <summary>
    ''' Places the datum shape at (0, 0, 0) relative to its parent; both creation and re-evaluation
    ''' go through this method.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        Dim datumPointShape As GenericShape
        Dim position As Position

        ' Implicit narrowing from BusinessObject to GenericShape, which throws
        ' InvalidCastException at run time if the object is some other type.
        datumPointShape = businessObject
        position = New Position(0, 0, 0)
        SetChildPositonRelativeToParent(datumPointShape, position) 'Position computed w.r.t Root Coordinate system
    End Sub

    Private Function ArcTan(ByVal d As Double) As Double
        ArcTan = Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG.EvaluateWeightCG; EvaluateAssembly calls it once per evaluation,
    ''' after the datum point is handled.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
