' Builds the solid shapes of a pole-mounted assembly from catalog dimensions, and keeps a datum
' point and a cable port on the equipment up to date. ConstructOutputs stacks two pole cylinders,
' then adds two U-bolt clamp sets at set heights and a head made of arm blocks, a cylindrical cap
' and two hinges. Every part is placed by composing a local matrix from GetTransformationMatrix
' with one or two parent frames held in m1 and m2, so each parent frame must be built before the
' parts that use it. EvaluateAssembly first stores the occurrence in _equipment, which the port
' helpers then read.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle

Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

Imports Ingr.SP3D.Common.Middle.Services

<CacheOption(CacheOptionType.Transient)>
<VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class V65HInclinedRail
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Assigned from Occurrence at the start of EvaluateAssembly. CreateCablePort1 and
    ''' EvaluateCablePort1 read its part number and placement matrix, so they must only run after
    ''' that assignment.
    ''' </summary>
    Private _equipment As Equipment

#Region "Inputs"
    ''' <summary>
    ''' Input index 1 is the catalog part, and the doubles follow at indexes 2 to 22. Each index
    ''' ties a field to its catalog attribute, so indexes must stay unique.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Diameters are halved before use as radii, so the default 0.0381 becomes a radius of 0.01905.
    ''' The other lengths are used directly as positions or extrusion depths in ConstructOutputs.
    ''' </summary>
    <InputDouble(2, "DimAPDia", "Adjustable Pole Diameter", 0.0381)>
    Public DimAPDia As InputDouble
    <InputDouble(3, "DimArmWid", "Arm Width", 0.088646)>
    Public DimArmWid As InputDouble
    <InputDouble(4, "DimBPDia", "Bottom Pole Diameter", 0.0508)>
    Public DimBPDia As InputDouble
    <InputDouble(5, "DimBPLen", "Bottom Pole Length", 1.64592)>
    Public DimBPLen As InputDouble
    <InputDouble(6, "DimClampH", "Clamp Height", 0.0508)>
    Public DimClampH As InputDouble
    <InputDouble(7, "DimClampL", "Clamp Length", 0.1778)>
    Public DimClampL As InputDouble
    <InputDouble(8, "DimClampThk", "Clamp Thickness", 0.00508)>
    Public DimClampThk As InputDouble
    <InputDouble(9, "DimClampW", "Clamp Width", 0.1016)>
    Public DimClampW As InputDouble
    ''' <summary>
    ''' Used as an angle in radians about Y. It is negated before it reaches GetTransformationMatrix
    ''' and tilts the arm frame, and with it everything mounted on the arm.
    ''' </summary>
    <InputDouble(10, "DimTHatAngle", "Top Hat Angle", 0)>
    Public DimTHatAngle As InputDouble
    <InputDouble(11, "DimTHatDep", "Top Hat Depth", 0.045212)>
    Public DimTHatDep As InputDouble
    <InputDouble(12, "DimTHatWid", "Top Hat Width", 0.295148)>
    Public DimTHatWid As InputDouble
    <InputDouble(13, "DimHeadDia", "Head Diameter", 0.258572)>
    Public DimHeadDia As InputDouble
    <InputDouble(14, "DimHToPole", "Head to Pole Center", 0.24765)>
    Public DimHToPole As InputDouble
    <InputDouble(15, "DimLFLen", "Light Fixture Length", 0.407162)>
    Public DimLFLen As InputDouble
    ''' <summary>
    ''' Acts only as a switch. Any nonzero value builds the lower arm, arm, cap and both hinges, and
    ''' 0 leaves all of them out.
    ''' </summary>
    <InputDouble(16, "DimTopHat", "Top Hat", 1)>
    Public DimTopHat As InputDouble
    <InputDouble(17, "DimTubeDia", "Handrail Tube Diameter", 0.0381)>
    Public DimTubeDia As InputDouble
    <InputDouble(18, "DimUBDia", "U-Bolt Diameter", 0.01016)>
    Public DimUBDia As InputDouble
    <InputDouble(19, "DimAPLen", "Adjustable Pole Length", 1.09728)>
    Public DimAPLen As InputDouble
    ''' <summary>
    ''' Height along the pole of the first clamp frame. DimClOff2 sets the second. With the defaults
    ''' the clamps sit at 1.016 and 1.143.
    ''' </summary>
    <InputDouble(20, "DimClOff1", "Clamp Offset 1", 1.016)>
    Public DimClOff1 As InputDouble
    <InputDouble(21, "DimClOff2", "Clamp Offset 2", 1.143)>
    Public DimClOff2 As InputDouble
    ''' <summary>
    ''' Angle in radians about Z. It turns the whole head frame, and so every head part, around the
    ''' pole axis.
    ''' </summary>
    <InputDouble(22, "DimPoleRot", "Pole Rotation Angle", 0)>
    Public DimPoleRot As InputDouble
#End Region

#Region "Outputs"
    ''' <summary>
    ''' The datum shape and the cable port are the assembly outputs kept by EvaluateAssembly. The
    ''' solid geometry goes to the SimplePhysical aspect instead.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Editable)>
    Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.[ReadOnly])>
    Public CablePort1 As AssemblyOutput
#End Region

#Region "Aspects"
    ''' <summary>
    ''' Every shape from ConstructOutputs is stored here under its own key, such as "BottomPole" or
    ''' "HingeUpper2".
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
#End Region

    ''' <summary>
    ''' Plain copy of a pipe port definition's values, taken once in the constructor. Later changes
    ''' to the definition do not reach it.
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
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' Flange projection and seating depth are copied only when the termination class
            ' equals 5. For every other class both stay 0, while the combined source fields below
            ' are still copied unchanged.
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
    ''' Turns Euler angles (X = bank, Y = heading, Z = attitude, in radians) into a unit quaternion
    ''' using half-angles. It then expands the quaternion into a 4x4 rotation and adds the
    ''' translation in entries 12 to 14.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        'Rotate about Y
        Dim SinHeading As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim CosHeading As Double = System.Math.Cos(eulerAngles.Y / 2)
        'Rotate about Z
        Dim SinAttitude As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim CosAttitude As Double = System.Math.Cos(eulerAngles.Z / 2)
        'Rotate about X
        Dim SinBank As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim CosBank As Double = System.Math.Cos(eulerAngles.X / 2)

        ' These two products appear in both x and w, so they are computed once.
        Dim CS As Double = CosHeading * CosAttitude
        Dim SS As Double = SinHeading * SinAttitude

        ' w holds the scalar part of the quaternion and x, y, z its components along X, Y and
        ' Z. The matrix terms below depend on exactly this assignment, so swapping any of
        ' these four changes every rotation in the class.
        Dim x As Double = SinBank * CS - CosBank * SS
        Dim y As Double = CosBank * SinHeading * CosAttitude + SinBank * CosHeading * SinAttitude
        Dim z As Double = CosBank * CosHeading * SinAttitude - SinBank * SinHeading * CosAttitude
        Dim w As Double = CosBank * CS + SinBank * SS

        'Convert the unit quaternion to a 4X4 transformation matrix
        Dim m As New Matrix4X4
        ' Example for angles (0, -π/2, 0): sin and cos of the half heading are -0.7071 and 0.7071,
        ' giving x = 0, y = -0.7071, z = 0, w = 0.7071. Entries 0 to 2 become (0, 0, 1) and
        ' entries 8 to 10 become (-1, 0, 0), so the first axis is turned onto +Z.
        m.SetIndexValue(0, w * w + x * x - y * y - z * z)
        m.SetIndexValue(1, 2 * x * y + 2 * w * z)
        m.SetIndexValue(2, 2 * x * z - 2 * w * y)
        m.SetIndexValue(3, 0)

        m.SetIndexValue(4, 2 * x * y - 2 * w * z)
        m.SetIndexValue(5, w * w - x * x + y * y - z * z)
        m.SetIndexValue(6, 2 * y * z + 2 * w * x)
        m.SetIndexValue(7, 0)

        m.SetIndexValue(8, 2 * x * z + 2 * w * y)
        m.SetIndexValue(9, 2 * y * z - 2 * w * x)
        m.SetIndexValue(10, w * w - x * x - y * y + z * z)
        m.SetIndexValue(11, 0)

        ' Entries 3, 7 and 11 stay 0 and entry 15 is 1, so the matrix is a rigid move with no
        ' projective part. The translation is applied after the rotation.
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)
        m.SetIndexValue(15, 1)

        Return m
    End Function

    ''' <summary>
    ''' Builds every physical shape in the same way. A local matrix for the part is composed with a
    ''' parent frame (m1 or m2, or both), and the result is applied to a primitive made at the
    ''' origin. Most parts are skipped when their governing dimension is not positive.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' One helper serves every cylinder and torus. Its active matrix is reset before each
            ' primitive, so no placement carries over between shapes and all positioning comes
            ' from the Transform call that follows.
            Dim oSymbolGeometryHelper As New SymbolGeometryHelper

            Dim vPosition As Vector
            Dim vDirection As Vector
            Dim pointList As List(Of Position)

            ' m1 and m2 are reused as parent frames. First they hold the two clamp frames, then
            ' the head frame (m1) and the arm frame (m2).
            Dim m As New Matrix4X4
            Dim m1 As New Matrix4X4
            Dim m2 As New Matrix4X4
            Dim m_ub1 As New Matrix4X4
            Dim m_ub2 As New Matrix4X4
            Dim PointList1 As Collection(Of Position)
            Dim PointList2 As Collection(Of Position)
            Dim myGeomOp As Geometry3d
            Dim myPort As ControlPoint
            Dim myBusinessObject As BusinessObject
            Dim uBoltgeom As Ingr.SP3D.Common.Middle.Geometry3d

            '' Create Cylinder for Adjustable Pole
            If (CBool(DimAPLen.Value > 0)) Then
                vPosition = New Vector(0, 0, DimBPLen.Value)
                ' Per the worked example in GetTransformationMatrix, this rotation turns the
                ' primitive's first axis onto +Z, standing the cylinder upright from its base
                ' point.
                vDirection = New Vector(0, -(Math.PI / 2), 0)
                m = GetTransformationMatrix(vPosition, vDirection)
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim cylinderGeom As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimAPDia.Value / 2, DimAPLen.Value)
                cylinderGeom.Transform(m)
                SimplePhysical.Outputs("AdjustablePole") = cylinderGeom
            End If

            '' Create Cylinder for Bottom Pole
            If (CBool(DimBPLen.Value > 0)) Then
                ' The bottom pole starts at the equipment origin and uses the same upright
                ' rotation as the upper pole.
                vPosition = New Vector(0, 0, 0)
                vDirection = New Vector(0, -(Math.PI / 2), 0)
                m = GetTransformationMatrix(vPosition, vDirection)
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim cylinderGeom As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimBPDia.Value / 2, DimBPLen.Value)
                cylinderGeom.Transform(m)
                SimplePhysical.Outputs("BottomPole") = cylinderGeom
            End If

            ' Transformation matrix for Clamp1
            vPosition = New Vector(0, 0, DimClOff1.Value)
            vDirection = New Vector(0, 0, 0)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            '' Create Hex Nut for Knuckle 1
            If (CBool(DimClampThk.Value > 0)) Then
                ' With the defaults the nut sits at x = -0.0254 - 0.00508 = -0.03048 and y =
                ' (0.0508 + 0.01016) / 2 = 0.03048. That is just outside the clamp plate, level
                ' with the first U-bolt leg.
                vPosition = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                ' A π turn about Z gives quaternion z = 1, w = 0, which negates X and Y. The nut's
                ' +X extrusion therefore runs toward -X, away from the pole.
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                ' The seven points trace a closed hexagon in the YZ plane with circumradius
                ' DimUBDia. The vertices are at (0, ±r) and (±r·sin 60°, ±r/2), and the first
                ' point is repeated to close it. For r = 0.01016 the side vertices are at y =
                ' ±0.008799.
                PointList1.Add(New Position(0, 0, -DimUBDia.Value))
                PointList1.Add(New Position(0, -(Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (-DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, -(Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, 0, DimUBDia.Value))
                PointList1.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (-DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, 0, -DimUBDia.Value))

                ' The hexagon is extruded DimClampThk along +X. The last argument asks for a
                ' capped solid.
                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampThk.Value, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("HexNut1") = myGeomOp
            End If

            '' Create Hex Nut for Knuckle 2
            If (CBool(DimClampThk.Value > 0)) Then
                vPosition = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, 0, -DimUBDia.Value))
                PointList1.Add(New Position(0, -(Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (-DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, -(Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, 0, DimUBDia.Value))
                PointList1.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (-DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, 0, -DimUBDia.Value))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampThk.Value, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("HexNut2") = myGeomOp
            End If

            '' Create Mount Plate Long 1
            If (CBool(DimClampL.Value > 0)) Then
                ' The plate's thickness is centred at x = -(0.0508 + 0.00508) / 2 = -0.02794. Its
                ' start is at y = 0.0254 + 2·0.01016 = 0.04572.
                vPosition = New Vector(-(DimBPDia.Value + DimClampThk.Value) / 2, ((DimBPDia.Value / 2) + (DimUBDia.Value * 2)), 0)
                ' A -π/2 turn about Z maps +X to -Y, so the DimClampL extrusion runs from y =
                ' 0.04572 down to -0.13208 with the defaults.
                vDirection = New Vector(0, 0, -(Math.PI / 2))
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                ' Rectangular profile, DimClampThk wide in Y and DimClampH tall in Z, centred on
                ' the origin and closed by repeating the first point. The same profile serves all
                ' six mount plates.
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampL.Value, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("MountPlateLong1") = myGeomOp
            End If

            '' Create Mount Plate Short 1
            If (CBool(DimClampL.Value * 0.6 > 0)) Then
                ' The short plate starts where the long plate ends (y = 0.04572 - 0.1778 =
                ' -0.13208) and is offset outward by DimClampW to x = -0.12954. Its +π/2 turn
                ' sends its 0.6·DimClampL = 0.10668 extrusion back toward +Y.
                vPosition = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value / 2 - DimClampW.Value, ((DimBPDia.Value / 2) + (DimUBDia.Value * 2) - DimClampL.Value), 0)
                vDirection = New Vector(0, 0, (Math.PI / 2))
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampL.Value * 0.6, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("MountPlateShort1") = myGeomOp
            End If

            '' Create Mount Plate Width 1
            If (CBool(DimClampW.Value > 0)) Then
                ' The width plate joins the two side plates at the far end. It starts at x =
                ' -0.03048, y = -0.13208 + 0.00254 = -0.12954, and its π turn runs DimClampW =
                ' 0.1016 toward -X, reaching the short plate at x = -0.13208.
                vPosition = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, (DimBPDia.Value / 2 + DimUBDia.Value * 2) + DimClampThk.Value / 2 - DimClampL.Value, 0)
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampW.Value, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("MountPlateWidth1") = myGeomOp
            End If

            '' Create Torus for U-Bolt 1
            Dim AddTorus1 As Boolean = True
            vPosition = New Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
            vDirection = New Vector(0, 0, 0)
            m = GetTransformationMatrix(vPosition, vDirection)
            m = m1 * m

            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            ' The torus has major radius (DimBPDia + DimUBDia) / 2 = 0.03048 and tube radius
            ' DimUBDia / 2 = 0.00508. Math.Round(180, 1) = 180 is always true, so the sweep is
            ' always π·180.1/180 ≈ 3.1433 rad, a little over a half turn.
            uBoltgeom = oSymbolGeometryHelper.CreateCircularTorus(MyBase.OccurrenceConnection, (DimBPDia.Value + DimUBDia.Value) / 2, DimUBDia.Value / 2, IIf(Math.Round(180, 1) = 180, Math.PI * 180.1 / 180, Math.PI))
            uBoltgeom.Transform(m)
            SimplePhysical.Outputs("Torus1") = uBoltgeom

            '' Create Cylinder for U-Bolt Leg1
            If (CBool(DimBPDia.Value / 2 + DimClampThk.Value * 6 > 0)) Then
                vPosition = New Vector(0, ((DimBPDia.Value + DimUBDia.Value) / 2), 0)
                ' The π turn about Z sends each leg toward -X from its point at y = ±0.03048, on
                ' the same side as the hex nuts and plates.
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m1 * m
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim cylinderGeom As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                cylinderGeom.Transform(m)
                SimplePhysical.Outputs("UboltLeg1") = cylinderGeom
            End If

            '' Create Cylinder for U-Bolt Leg2
            If (CBool(DimBPDia.Value / 2 + DimClampThk.Value * 6 > 0)) Then
                vPosition = New Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m1 * m
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim cylinderGeom As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                cylinderGeom.Transform(m)
                SimplePhysical.Outputs("UboltLeg2") = cylinderGeom
            End If

            ' Transformation matrix for Clamp2
            vPosition = New Vector(0, 0, DimClOff2.Value)
            vDirection = New Vector(Math.PI, 0, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            '' Create Hex Nut for Knuckle 3
            If (CBool(DimClampThk.Value > 0)) Then
                vPosition = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                ' The local placement is applied inside the flipped frame. Because of the flip,
                ' the nut given +Y here ends up at -Y on the pole.
                m = m2 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, 0, -DimUBDia.Value))
                PointList1.Add(New Position(0, -(Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (-DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, -(Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, 0, DimUBDia.Value))
                PointList1.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (-DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, 0, -DimUBDia.Value))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampThk.Value, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("HexNut3") = myGeomOp
            End If

            '' Create Hex Nut for Knuckle 4
            If (CBool(DimClampThk.Value > 0)) Then
                vPosition = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m2 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, 0, -DimUBDia.Value))
                PointList1.Add(New Position(0, -(Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (-DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, -(Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, 0, DimUBDia.Value))
                PointList1.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * DimUBDia.Value), (-DimUBDia.Value / 2)))
                PointList1.Add(New Position(0, 0, -DimUBDia.Value))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampThk.Value, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("HexNut4") = myGeomOp
            End If

            '' Create Mount Plate Long 2
            If (CBool(DimClampL.Value > 0)) Then
                vPosition = New Vector(-(DimBPDia.Value + DimClampThk.Value) / 2, ((DimBPDia.Value / 2) + (DimUBDia.Value * 2)), 0)
                vDirection = New Vector(0, 0, -(Math.PI / 2))
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m2 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampL.Value, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("MountPlateLong2") = myGeomOp
            End If

            '' Create Mount Plate Short 2
            If (CBool(DimClampL.Value * 0.6 > 0)) Then
                vPosition = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value / 2 - DimClampW.Value, ((DimBPDia.Value / 2) + (DimUBDia.Value * 2) - DimClampL.Value), 0)
                vDirection = New Vector(0, 0, (Math.PI / 2))
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m2 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampL.Value * 0.6, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("MountPlateShort2") = myGeomOp
            End If

            '' Create Mount Plate Width 2
            If (CBool(DimClampW.Value > 0)) Then
                vPosition = New Vector(-DimBPDia.Value / 2 - DimClampThk.Value, (DimBPDia.Value / 2 + DimUBDia.Value * 2) + DimClampThk.Value / 2 - DimClampL.Value, 0)
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m2 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                PointList1.Add(New Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), DimClampW.Value, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("MountPlateWidth2") = myGeomOp
            End If

            '' Create Torus for U-Bolt 2
            Dim AddTorus2 As Boolean = True
            vPosition = New Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
            vDirection = New Vector(0, 0, 0)
            m = GetTransformationMatrix(vPosition, vDirection)
            m = m2 * m

            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            uBoltgeom = oSymbolGeometryHelper.CreateCircularTorus(MyBase.OccurrenceConnection, (DimBPDia.Value + DimUBDia.Value) / 2, DimUBDia.Value / 2, IIf(Math.Round(180, 1) = 180, Math.PI * 180.1 / 180, Math.PI))
            uBoltgeom.Transform(m)
            SimplePhysical.Outputs("Torus2") = uBoltgeom

            '' Create Cylinder for U-Bolt Leg3
            If (CBool(DimBPDia.Value / 2 + DimClampThk.Value * 6 > 0)) Then
                ' Leg 3 is given -Y and leg 4 +Y, the reverse of legs 1 and 2. After the Y flip in
                ' m2, leg 3 lies on the +Y side like leg 1.
                vPosition = New Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m2 * m
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim cylinderGeom As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                cylinderGeom.Transform(m)
                SimplePhysical.Outputs("UboltLeg3") = cylinderGeom
            End If

            '' Create Cylinder for U-Bolt Leg4
            If (CBool(DimBPDia.Value / 2 + DimClampThk.Value * 6 > 0)) Then
                vPosition = New Vector(0, ((DimBPDia.Value + DimUBDia.Value) / 2), 0)
                vDirection = New Vector(0, 0, Math.PI)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m2 * m
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim cylinderGeom As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                cylinderGeom.Transform(m)
                SimplePhysical.Outputs("UboltLeg4") = cylinderGeom
            End If

            ' Head Transformation Matrix
            vPosition = New Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            vDirection = New Vector(0, 0, DimPoleRot.Value)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            '' Create Arm Lower
            If (CBool(CDbl(DimTopHat.Value <> 0))) Then
                ' The block is 4/3·DimTHatDep tall (0.060283 with the defaults) and is centred at
                ' half that height, so its base rests on the head frame origin.
                vPosition = New Vector(-0.030607, 0, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2)
                vDirection = New Vector(0, 0, 0)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, -DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                PointList1.Add(New Position(0, DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                PointList1.Add(New Position(0, DimArmWid.Value / 2, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                PointList1.Add(New Position(0, -DimArmWid.Value / 2, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                PointList1.Add(New Position(0, -DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                ' The 0.061214 extrusion starts at x = -0.030607, so the lower block spans x =
                ' ±0.030607, centred on the pole axis.
                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), 0.030607 * 2, True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("ArmLower") = myGeomOp
            End If

            '' Create Arm
            vPosition = New Vector(-0.030607, 0, DimTHatDep.Value + DimTHatDep.Value / 3)
            vDirection = New Vector(0, -DimTHatAngle.Value, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)
            ' And evaluates both sides, which is harmless here because neither side has side
            ' effects. The arm length DimHToPole + 0.030607 makes the arm reach x = DimHToPole
            ' measured from the pole axis.
            If ((DimHToPole.Value + 0.030607 > 0) And (DimTopHat.Value <> 0)) Then
                vPosition = New Vector(0, 0, -(DimTHatDep.Value) / 2)
                vDirection = New Vector(0, 0, 0)
                m = GetTransformationMatrix(vPosition, vDirection)
                ' Composition is local, then arm frame, then head frame. Reversing the two
                ' multiplications would apply the tilt about the head origin instead of about the
                ' pivot.
                m = m2 * m
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0, -DimArmWid.Value / 2, -(DimTHatDep.Value) / 2, False))
                PointList1.Add(New Position(0, DimArmWid.Value / 2, -(DimTHatDep.Value) / 2, False))
                PointList1.Add(New Position(0, DimArmWid.Value / 2, (DimTHatDep.Value) / 2, False))
                PointList1.Add(New Position(0, -DimArmWid.Value / 2, (DimTHatDep.Value) / 2, False))
                PointList1.Add(New Position(0, -DimArmWid.Value / 2, -(DimTHatDep.Value) / 2, False))

                myGeomOp = New Projection3d(New LineString3d(PointList1), New Vector(1, 0, 0), (DimHToPole.Value + 0.030607), True)
                myGeomOp.Transform(m)
                SimplePhysical.Outputs("Arm") = myGeomOp
            End If

            '' Create Top Hat
            If ((DimTHatDep.Value > 0) And (DimTopHat.Value <> 0)) Then
                ' The cap is centred on the far end of the arm, DimHToPole + 0.030607 = 0.278257
                ' along the tilted arm frame.
                vPosition = New Vector(DimHToPole.Value + 0.030607, 0, 0)
                ' A π/2 turn about Y turns the first axis onto (0, 0, -1). The cap cylinder of
                ' length DimTHatDep therefore hangs from z = 0 down to -DimTHatDep, matching the
                ' depth of the arm block.
                vDirection = New Vector(0, (Math.PI / 2), 0)
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m2 * m
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim cylinderGeom As Ingr.SP3D.Common.Middle.Geometry3d = oSymbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimHeadDia.Value / 2, DimTHatDep.Value)
                cylinderGeom.Transform(m)
                SimplePhysical.Outputs("Hat") = cylinderGeom
            End If

            ' Create Hinge Upper
            If (DimTopHat.Value <> 0) Then
                ' Hinge Transformation Matrix
                vPosition = New Vector(DimHToPole.Value + 0.030607, DimHeadDia.Value / 2 * 0.99, (DimTHatDep.Value / 4 - DimTHatDep.Value))
                vDirection = New Vector(0, 0, (Math.PI / 2))
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m2 * m
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList2 = New Collection(Of Position)
                ' The outer end is a 0.0254 by 0.00635 rectangle at height (DimTHatWid -
                ' DimHeadDia) / 2 + 0.01·DimHeadDia / 2 = 0.018288 + 0.001293 = 0.019581.
                PointList2.Add(New Position(0.0127, (-(DimTHatDep.Value / 2) / 2) + 0, (((DimTHatWid.Value) - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList2.Add(New Position(-0.0127, (-(DimTHatDep.Value / 2) / 2) + 0, (((DimTHatWid.Value) - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList2.Add(New Position(-0.0127, (0.00635 - DimTHatDep.Value / 2 / 2) + 0, (((DimTHatWid.Value) - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList2.Add(New Position(0.0127, (0.00635 - DimTHatDep.Value / 2 / 2) + 0, (((DimTHatWid.Value) - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList2.Add(New Position(0.0127, (-(DimTHatDep.Value / 2) / 2) + 0, (((DimTHatWid.Value) - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList1 = New Collection(Of Position)
                ' The inner end is a 0.0254 rectangle spanning y = ±DimTHatDep / 4 (±0.011303) at
                ' height 0. The ruled surface therefore tapers from this end to the thinner outer
                ' one.
                PointList1.Add(New Position(0.0127, (-(DimTHatDep.Value / 2) / 2), 0))
                PointList1.Add(New Position(-0.0127, (-(DimTHatDep.Value / 2) / 2), 0))
                PointList1.Add(New Position(-0.0127, (DimTHatDep.Value / 2 / 2), 0))
                PointList1.Add(New Position(0.0127, (DimTHatDep.Value / 2 / 2), 0))
                PointList1.Add(New Position(0.0127, (-(DimTHatDep.Value / 2) / 2), 0))
                ' Ruled3d joins matching points of the two closed outlines in order, so both lists
                ' need the same number of points in the same winding.
                myGeomOp = New Ruled3d(New LineString3d(PointList2), New LineString3d(PointList1), True)
                ' This matrix swaps the axes cyclically. With rows (0,1,0), (0,0,1) and (1,0,0),
                ' local X goes to Y, Y to Z and Z to X. The profile's height along Z thus becomes
                ' the length along X, which the hinge placement then turns outward.
                Dim symmetryMatrix As New Matrix4X4(New System.Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)
                myGeomOp.Transform(m * symmetryMatrix)
                SimplePhysical.Outputs("HingeUpper1") = myGeomOp
            End If

            ' Create Hinge Upper Pivot
            If (DimTopHat.Value <> 0) Then
                ' Hinge Transformation Matrix
                vPosition = New Vector(DimHToPole.Value + 0.030607, -(DimHeadDia.Value / 2 * 0.99), (DimTHatDep.Value / 4 - DimTHatDep.Value))
                vDirection = New Vector(0, 0, (Math.PI / -2))
                m = GetTransformationMatrix(vPosition, vDirection)
                m = m2 * m
                m = m1 * m

                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                PointList2 = New Collection(Of Position)
                PointList2.Add(New Position(0.0127, (-(DimTHatDep.Value / 2) / 2) + 0, ((DimTHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList2.Add(New Position(-0.0127, (-(DimTHatDep.Value / 2) / 2) + 0, ((DimTHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList2.Add(New Position(-0.0127, (0.00635 - DimTHatDep.Value / 2 / 2) + 0, ((DimTHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList2.Add(New Position(0.0127, (0.00635 - DimTHatDep.Value / 2 / 2) + 0, ((DimTHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList2.Add(New Position(0.0127, (-(DimTHatDep.Value / 2) / 2) + 0, ((DimTHatWid.Value - DimHeadDia.Value) / 2) + (DimHeadDia.Value / 2 * 0.01)))
                PointList1 = New Collection(Of Position)
                PointList1.Add(New Position(0.0127, (-(DimTHatDep.Value / 2) / 2), 0))
                PointList1.Add(New Position(-0.0127, (-(DimTHatDep.Value / 2) / 2), 0))
                PointList1.Add(New Position(-0.0127, DimTHatDep.Value / 2 / 2, 0))
                PointList1.Add(New Position(0.0127, DimTHatDep.Value / 2 / 2, 0))
                PointList1.Add(New Position(0.0127, (-(DimTHatDep.Value / 2) / 2), 0))

                myGeomOp = New Ruled3d(New LineString3d(PointList2), New LineString3d(PointList1), True)
                Dim symmetryMatrix As New Matrix4X4(New System.Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)
                myGeomOp.Transform(m * symmetryMatrix)
                SimplePhysical.Outputs("HingeUpper2") = myGeomOp
            End If
            ' *********************END MAIN GEOMETRY*******************************************

            vPosition = New Vector(0, 0, DimClOff1.Value)
            vDirection = New Vector(0, 0, 0)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff2.Value)
            vDirection = New Vector(Math.PI, 0, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            vDirection = New Vector(0, 0, DimPoleRot.Value)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(-0.030607, 0, DimTHatDep.Value + (DimTHatDep.Value / 3))
            vDirection = New Vector(0, -DimTHatAngle.Value, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff1.Value)
            vDirection = New Vector(0, 0, 0)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff2.Value)
            vDirection = New Vector(Math.PI, 0, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            vDirection = New Vector(0, 0, DimPoleRot.Value)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(-0.030607, 0, DimTHatDep.Value + (DimTHatDep.Value / 3))
            vDirection = New Vector(0, -DimTHatAngle.Value, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff1.Value)
            vDirection = New Vector(0, 0, 0)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff2.Value)
            vDirection = New Vector(Math.PI, 0, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            vDirection = New Vector(0, 0, DimPoleRot.Value)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(-0.030607, 0, DimTHatDep.Value + (DimTHatDep.Value / 3))
            vDirection = New Vector(0, -DimTHatAngle.Value, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff1.Value)
            vDirection = New Vector(0, 0, 0)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff2.Value)
            vDirection = New Vector(Math.PI, 0, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            vDirection = New Vector(0, 0, DimPoleRot.Value)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(-0.030607, 0, DimTHatDep.Value + (DimTHatDep.Value / 3))
            vDirection = New Vector(0, -DimTHatAngle.Value, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff1.Value)
            vDirection = New Vector(0, 0, 0)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff2.Value)
            vDirection = New Vector(Math.PI, 0, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            vDirection = New Vector(0, 0, DimPoleRot.Value)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(-0.030607, 0, DimTHatDep.Value + (DimTHatDep.Value / 3))
            vDirection = New Vector(0, -DimTHatAngle.Value, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff1.Value)
            vDirection = New Vector(0, 0, 0)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimClOff2.Value)
            vDirection = New Vector(Math.PI, 0, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            vDirection = New Vector(0, 0, DimPoleRot.Value)
            m1 = GetTransformationMatrix(vPosition, vDirection)

            vPosition = New Vector(-0.030607, 0, DimTHatDep.Value + (DimTHatDep.Value / 3))
            vDirection = New Vector(0, -DimTHatAngle.Value, 0)
            m2 = GetTransformationMatrix(vPosition, vDirection)
        Catch ex As Exception
            ' Rethrowing with a bare Throw keeps the original exception and its stack trace for
            ' the caller.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' For each output the user has not deleted, this creates it when missing, or re-evaluates it
    ''' unless the user has taken control of its behavior. It then allows independent deletion only
    ''' for user-controlled outputs.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must come first, because both cable port helpers read _equipment.
            _equipment = CType(Occurrence, Equipment)

            ' Create '.DatumPoint1' output.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' This is set after the output exists, so the flag always reflects the current
                ' output, including a newly created one.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Create '.CablePort1' output.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Called on every evaluation with the occurrence as the business object.
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "CablePort1 Helper Methods"
    ''' <summary>
    ''' Creates port number 1 on the equipment for the part's part number, and links its reference
    ''' geometry to the output slot. It then places the port at once through EvaluateCablePort1, so
    ''' a new port never goes back unplaced.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' Type of port objects
        Dim port As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        ' Set the reference geometry of the port
        port.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim businessObject As BusinessObject = port
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Places the port on the equipment. The local matrix has zero translation, so the location is
    ''' the equipment origin. The normal is the X axis of the equipment matrix after a π/2 turn
    ''' about Y, whose first axis is (0, 0, -1) before the equipment placement is applied.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' Type of port objects
        Dim port As CablePort = CType(businessObject, CablePort)
        ' Set the placement type of the port
        port.PortConstraint.PortPlacementType = PortPlacementType.ByPlane

        Dim vPosition As Vector
        Dim vDirection As Vector
        vPosition = New Vector(0, 0, 0)
        vDirection = New Vector(0, (Math.PI / 2), 0)
        ' Transformation matrix for the port
        Dim m As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(vPosition, vDirection)
        ' Length at which the port is to be located from the origin of the equipment
        port.Location = m.Origin
        ' Orientation of the port
        port.NormalVector = m.XAxis
    End Sub
#End Region

#Region "DatumPoint1 Helper Methods"
    ''' <summary>
    ''' Creates the datum shape in the Detailed aspect along +X at the origin, then runs
    ''' EvaluateDatumPoint1 so the new shape and later updates share one placement path.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim location As Position = New Position(0.0, 0.0, 0.000000)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.Detailed, AxisDirection.posX, location, False)
        Dim businessObject As BusinessObject = shape
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Each non-user-controlled evaluation puts the datum shape back at the parent origin,
    ''' overriding any other position it had.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim shape As GenericShape = CType(businessObject, GenericShape)
        Dim position As Position = New Position(0.0, 0.0, 0.000000)
        SetChildPositonRelativeToParent(shape, position)
    End Sub
#End Region

    ''' <summary>
    ''' Returns the arctangent in radians, in the range (-π/2, π/2).
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function


#Region "ICustomWeightCG Members"

    ''' <summary>
    ''' The body is empty, so the call from EvaluateAssembly computes no weight or centre of gravity
    ''' here.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region
End Class
