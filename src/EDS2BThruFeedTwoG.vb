' Builds a parametric equipment symbol from a catalog part and thirteen dimension inputs: a body
' box, a hub cylinder, two bolts, two mount boxes, and two matching surface covers, each cover
' made of two plates and two cylinders. ConstructOutputs places every solid the same way. It
' builds the solid at the local origin, moves it with a matrix from GetTransformationMatrix, and
' stores it under a fixed name in the physical aspect, skipping any solid whose size guard is not
' positive. EvaluateAssembly runs separately. It first caches the occurrence in _equipment, then
' creates or re-evaluates the datum point and the two cable ports, respecting user deletion and
' user control. The cable ports reuse the hub cylinder's translation and 90° turn about Y,
' mirrored in z for port 2, composed with the equipment matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' These attributes declare the symbol's cache option, version and variable outputs.
''' ConstructOutputs assigns each shape only when its own dimension guard is positive, so the set of
''' outputs can differ between evaluations.
''' </summary>
<CacheOption(CacheOptionType.Warm)>
<VariableOutputs>
<SymbolVersion("1.0.0.0")>
  Public Class EDS2BThruFeedTwoG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

    ''' <summary>
    ''' Set to the occurrence at the start of EvaluateAssembly. The cable port create and evaluate
    ''' methods read its part number and matrix, so they must only run after that assignment.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Flat copy of a PipePortDef's end, flange, liner, diameter, rating and schedule values, read
    ''' once in the constructor.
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

      Public Sub New(ByVal pipePortDef As PipePortDef)

        Me.EndPractice = pipePortDef.EndPractice
        Me.EndPreparation = pipePortDef.EndPreparation
        Me.EndStandard = pipePortDef.EndStandard
        Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
        Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness

        Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
        Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
        ' Only termination class 5 fills FlangeProjection and SeatingDepth; any other class forces
        ' both to zero. The combined FlangeProjectionOrSocketOffset and
        ' SeatingOrGrooveOrSocketDepth fields keep the definition's raw values in every case.
        If pipePortDef.TerminationClass = 5 Then
          Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
          Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
        Else
          Me.FlangeProjection = 0
          Me.SeatingDepth = 0
        End If
        ' FlowDirection passes through CInt before being stored in a Long field.
        Me.FlowDirection = CInt(pipePortDef.FlowDirection)
        Me.ID = pipePortDef.Id
        Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
        Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
        ' The nominal diameter is split into its numeric size and its unit text, so NPD can only
        ' be interpreted together with NPDUnitType.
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

#Region "Input Definitions"

    ''' <summary>
    ''' Index 1 is the catalog part, and the thirteen dimensions follow at indexes 2 to 14 in this
    ''' order. The last attribute argument of each dimension is its default value.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' The bolt inputs size and place the two Bolt cylinders: radius DimBoltDia/2, with offsets of
    ''' ±DimBoltH across and ±DimBoltV/2 along the length.
    ''' </summary>
    <InputDouble(2, "DimBoltDia", "Bolt Diameter", 0.00873125)>
    Public DimBoltDia As InputDouble
    <InputDouble(3, "DimBoltH", "Bolt Horizontal Distance", 0.0333375)>
    Public DimBoltH As InputDouble
    <InputDouble(4, "DimBoltV", "Bolt Vertical Distance", 0.149225)>
    Public DimBoltV As InputDouble
    ''' <summary>
    ''' DimDep and DimInDep together fix the body: BodyBox1 is DimInDep deep and ends at x =
    ''' -DimDep, and both surface covers start from -DimDep.
    ''' </summary>
    <InputDouble(5, "DimDep", "Enclosure Depth", 0.0777875)>
    Public DimDep As InputDouble
    <InputDouble(6, "DimHubD", "Hub Diameter", 0.0127)>
    Public DimHubD As InputDouble
    ''' <summary>
    ''' DimHubDist sets the x offset of the hub cylinder and of both cable ports. DimHubH extends
    ''' the hub beyond DimLen at each end and also scales the mount box depth.
    ''' </summary>
    <InputDouble(7, "DimHubDist", "Hub Distance", 0.01905)>
    Public DimHubDist As InputDouble
    <InputDouble(8, "DimHubH", "Hub Height", 0.0206375)>
    Public DimHubH As InputDouble
    <InputDouble(9, "DimInDep", "Enclosure Inside Depth", 0.0682625)>
    Public DimInDep As InputDouble
    <InputDouble(10, "DimLen", "Enclosure Length", 0.12938125)>
    Public DimLen As InputDouble
    ''' <summary>
    ''' DimMThk is both the bolt length and the mount box thickness; when it is not positive, both
    ''' bolts are skipped.
    ''' </summary>
    <InputDouble(11, "DimMThk", "Mount Thickness", 0.01190625)>
    Public DimMThk As InputDouble
    ''' <summary>
    ''' Only fractions of DimSThk are used: a quarter for each cover plate and a half for each cover
    ''' cylinder.
    ''' </summary>
    <InputDouble(12, "DimSThk", "Surface Cover Thickness", 0.06985)>
    Public DimSThk As InputDouble
    ''' <summary>
    ''' DimSW is the cover width. The covers are shifted across by ±(DimWid - DimSW)/2, so each
    ''' cover sits flush with one y side of the body.
    ''' </summary>
    <InputDouble(13, "DimSW", "Surface Cover Width", 0.0889)>
    Public DimSW As InputDouble
    <InputDouble(14, "DimWid", "Enclosure Width", 0.1825625)>
    Public DimWid As InputDouble

#End Region

#Region "Output Definitions"
    ''' <summary>
    ''' Datum shape placed at the symbol origin, with its datum-shape properties managed as
    ''' constant.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Constant)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Cable ports are positioned by code, and their orientation properties are exposed read-only.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)>
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)>
    Public CablePort2 As AssemblyOutput

#End Region

#Region "Aspect Definitions"
    ''' <summary>
    ''' Every solid built in ConstructOutputs is stored by name in this aspect's Outputs.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As Ingr.SP3D.Common.Middle.AspectDefinition
#End Region

#Region "Methods"

    ''' <summary>
    ''' Converts X, Y and Z Euler angles in radians into a quaternion using half-angle sines and
    ''' cosines. It then expands that into a 4x4 matrix with the rotation in entries 0 to 10 and the
    ''' translation in 12 to 14. No return type is declared, so every caller converts the result
    ''' with CType to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
      Dim sinyBy2 As Double = Math.Sin(eulerAngles.Y / 2.0)
      Dim cosyBy2 As Double = Math.Cos(eulerAngles.Y / 2.0)
      Dim sinzBy2 As Double = Math.Sin(eulerAngles.Z / 2.0)
      Dim coszBy2 As Double = Math.Cos(eulerAngles.Z / 2.0)
      Dim sinxBy2 As Double = Math.Sin(eulerAngles.X / 2.0)
      Dim cosxBy2 As Double = Math.Cos(eulerAngles.X / 2.0)

      Dim cosyBy2mulcoszBy2 As Double = cosyBy2 * coszBy2
      Dim sinyBy2mulsinzBy2 As Double = sinyBy2 * sinzBy2
      ' p, q and r are the vector part and s is the scalar part of the quaternion. For zero angles
      ' s = 1 and p = q = r = 0, which yields the identity rotation.
      Dim p As Double = sinxBy2 * cosyBy2mulcoszBy2 - cosxBy2 * sinyBy2mulsinzBy2
      Dim q As Double = cosxBy2 * sinyBy2 * coszBy2 + sinxBy2 * cosyBy2 * sinzBy2
      Dim r As Double = cosxBy2 * cosyBy2 * sinzBy2 - sinxBy2 * sinyBy2 * coszBy2
      Dim s As Double = cosxBy2 * cosyBy2mulcoszBy2 + sinxBy2 * sinyBy2mulsinzBy2

      Dim matrix As New Matrix4X4
      ' Entries 0 to 10 hold the rotation in rows of four, with 3, 7 and 11 left at zero. For Y =
      ' 180° and X = Z = 0, q = 1 and p = r = s = 0, so entries 0 and 10 become -1 and entry 5
      ' becomes 1, negating x and z. For Y = 90°, q = s ≈ 0.7071, so entry 0 is 0, entry 2 is -1
      ' and entry 8 is 1.
      matrix.SetIndexValue(0, s * s + p * p - q * q - r * r)
      matrix.SetIndexValue(1, 2 * p * q + 2 * s * r)
      matrix.SetIndexValue(2, 2 * p * r - 2 * s * q)
      matrix.SetIndexValue(3, 0)
      matrix.SetIndexValue(4, 2 * p * q - 2 * s * r)
      matrix.SetIndexValue(5, s * s - p * p + q * q - r * r)
      matrix.SetIndexValue(6, 2 * q * r + 2 * s * p)
      matrix.SetIndexValue(7, 0)
      matrix.SetIndexValue(8, 2 * p * r + 2 * s * q)
      matrix.SetIndexValue(9, 2 * q * r - 2 * s * p)
      matrix.SetIndexValue(10, s * s - p * p - q * q + r * r)
      matrix.SetIndexValue(11, 0)
      ' The translation sits in entries 12 to 14 with entry 15 set to 1, so a point is rotated
      ' about the local origin and then shifted.
      matrix.SetIndexValue(12, translation.X)
      matrix.SetIndexValue(13, translation.Y)
      matrix.SetIndexValue(14, translation.Z)
      matrix.SetIndexValue(15, 1)
      Return matrix
    End Function
#End Region

#Region "Construct Outputs"

    ''' ----------------------------------------------------------------------------------------
    ''' <summary>
    '''     The ConstructOutputs method creates each physical shape (output) which comprises the equipment assembly.
    ''' </summary>
    ''' <remarks>
    '''     Outputs are assigned to the physical aspect by name.  All outputs are Geometry3d.
    ''' </remarks>
    ''' -----------------------------------------------------------------------------------------
    Protected Overrides Sub ConstructOutputs()
      ' Every shape follows the same sequence: compute a local placement, reset the helper's
      ' active matrix, build the solid at the origin, transform it, and store it under its fixed
      ' name. A shape whose guard is not positive is not assigned on that pass.
      Try
        Dim symbolGeomHelper As SymbolGeometryHelper
        symbolGeomHelper = New SymbolGeometryHelper
        Dim transformationMatrix As Matrix4X4
        Dim shape As Geometry3d
        Dim translation As Vector
        Dim eulerAngles As Vector

        'To create physical aspect
        '-------------------------
        Dim oLineString3d As Collection(Of Ingr.SP3D.Common.Middle.Position)

        transformationMatrix = New Matrix4X4

        Dim NoSurfaceMatrix As Matrix4X4
        NoSurfaceMatrix = New Matrix4X4

        Dim SurfaceMatrix As Matrix4X4
        SurfaceMatrix = New Matrix4X4

        Dim Surface2Matrix As Matrix4X4
        Surface2Matrix = New Matrix4X4

        ' The guard reduces to DimInDep > 0. With the defaults the shift is -(0.0777875 -
        ' 0.0682625) = -0.009525. After the 180° turn about Y, the box, extruded 0.0682625 along
        ' +x, runs from x = -0.009525 to x = -0.0777875, ending at -DimDep.
        If DimDep.Value - (DimDep.Value - DimInDep.Value) > 0 Then

          translation = New Vector(-(DimDep.Value - DimInDep.Value), 0, 0)
          eulerAngles = New Vector((0 * Math.PI / 180.0), (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          oLineString3d = New Collection(Of Position)
          ' The closed rectangle lies in the x = 0 plane, spanning DimWid in y and DimLen in z,
          ' centred on the origin. That symmetry is why the 180° turn leaves its outline in place.
          oLineString3d.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, DimWid.Value / 2, -DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, DimWid.Value / 2, DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, -DimWid.Value / 2, DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, -DimWid.Value / 2, -DimLen.Value / 2, False))

          ''The X-axis value of the positions passed is used as the direction of projection for the surface boundary.'
          shape = New Projection3d(New LineString3d(oLineString3d), New Vector(1, 0, 0), DimDep.Value - (DimDep.Value - DimInDep.Value), True)

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("BodyBox1") = shape

        End If

        ' With the defaults, the hub length is 0.12938125 + 2 × 0.0206375 = 0.17065625 and its
        ' radius is 0.0127 × 1.25 / 2 = 0.0079375. Its frame moves to z = half that length and x =
        ' -DimHubDist, the same placement EvaluateCablePort1 uses.
        If DimLen.Value + ((2.0) * DimHubH.Value) > 0 Then

          translation = New Vector(-DimHubDist.Value, 0, ((DimLen.Value + ((2.0) * DimHubH.Value)) / 2))
          eulerAngles = New Vector((0 * Math.PI / 180.0), (90 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

          ' The active matrix is reset before each creation, so placement comes only from the
          ' Transform call that follows.
          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          shape = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, (DimHubD.Value * (1.25)) / 2, DimLen.Value + ((2.0) * DimHubH.Value))

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("HubCylinder1") = shape

        End If

        ' Zero translation and zero angles give s = 1 and p = q = r = 0, so NoSurfaceMatrix is the
        ' identity. Multiplying the bolt and mount placements by it leaves them unchanged.
        translation = New Vector(0, 0, 0)
        eulerAngles = New Vector(0, 0, 0)
        NoSurfaceMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        If DimMThk.Value > 0 Then

          ' Bolt1 and Bolt2 sit at opposite corners: (+DimBoltH, +DimBoltV/2) here and the negated
          ' pair below, which is (±0.0333375, ±0.0746125) with the defaults.
          translation = New Vector(0, DimBoltH.Value, DimBoltV.Value / 2)
          eulerAngles = New Vector(0, (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = NoSurfaceMatrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          shape = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2.0, DimMThk.Value)

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("Bolt1") = shape

        End If

        If DimMThk.Value > 0 Then

          translation = New Vector(0, -DimBoltH.Value, -DimBoltV.Value / 2)
          eulerAngles = New Vector(0, (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = NoSurfaceMatrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          shape = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBoltDia.Value / 2.0, DimMThk.Value)

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("Bolt2") = shape

        End If

        ' The guard reduces to DimHubH > 0. Let h = 1.25 × DimHubD. The offset DimSW/4 - h/4 plus
        ' the half-width (DimSW/2 + h/2)/2 puts the box's y extent from -h/2 to DimSW/2, which is
        ' -0.0079375 to 0.04445 with the defaults.
        If DimHubH.Value * (1.25) > 0 Then

          translation = New Vector(-DimMThk.Value / 2, DimSW.Value / 4 - DimHubD.Value * (1.25) / 4, DimLen.Value / 2 + DimHubH.Value)
          eulerAngles = New Vector((0 * Math.PI / 180.0), (90 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = NoSurfaceMatrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          oLineString3d = New Collection(Of Position)
          ' The profile is centred on the origin and is DimMThk thick along z. The translation
          ' carries it to z = DimLen/2 + DimHubH, which is 0.085328125 with the defaults, and it
          ' is extruded 1.25 × DimHubH.
          oLineString3d.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, -DimMThk.Value / 2, False))
          oLineString3d.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, -DimMThk.Value / 2, False))
          oLineString3d.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, DimMThk.Value / 2, False))
          oLineString3d.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, DimMThk.Value / 2, False))
          oLineString3d.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, -DimMThk.Value / 2, False))

          ''The X-axis value of the positions passed is used as the direction of projection for the surface boundary.'
          shape = New Projection3d(New LineString3d(oLineString3d), New Vector(1, 0, 0), DimHubH.Value * (1.25), True)

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("MountBox1") = shape

        End If

        If DimHubH.Value * (1.25) > 0 Then

          ' MountBox2 mirrors MountBox1: the y and z offsets are negated and the turn is -90°
          ' instead of 90°. A turn about Y keeps y, so its y extent runs from -DimSW/2 to +h/2.
          translation = New Vector(-DimMThk.Value / 2, -DimSW.Value / 4 + DimHubD.Value * (1.25) / 4, -DimLen.Value / 2 - DimHubH.Value)
          eulerAngles = New Vector((0 * Math.PI / 180.0), (-90 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = NoSurfaceMatrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          oLineString3d = New Collection(Of Position)
          oLineString3d.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, -DimMThk.Value / 2, False))
          oLineString3d.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, -DimMThk.Value / 2, False))
          oLineString3d.Add(New Position(0, (DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, DimMThk.Value / 2, False))
          oLineString3d.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, DimMThk.Value / 2, False))
          oLineString3d.Add(New Position(0, -(DimSW.Value / 2 + DimHubD.Value * (1.25) / 2) / 2, -DimMThk.Value / 2, False))

          ''The X-axis value of the positions passed is used as the direction of projection for the surface boundary.'
          shape = New Projection3d(New LineString3d(oLineString3d), New Vector(1, 0, 0), DimHubH.Value * (1.25), True)

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("MountBox2") = shape

        End If

        ' SurfaceMatrix shifts across by (DimWid - DimSW)/2, 0.04683125 with the defaults, lining
        ' the first cover's outer edge up with the body's +DimWid/2 side. Every rotation combined
        ' with it is about Y, which keeps y, so the product gives the same result in either order.
        translation = New Vector(0, -DimSW.Value / 2 + DimWid.Value / 2, 0)
        eulerAngles = New Vector((0 * Math.PI / 180.0), (0 * Math.PI / 180.0), (0 * Math.PI / 180.0))
        SurfaceMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        ' The guard reduces to DimSThk > 0. The first plate is DimSThk/4 thick (0.0174625 with the
        ' defaults). After the 180° turn it spans x from -DimDep outward to -DimDep - DimSThk/4.
        If DimSThk.Value * (0.25) > 0 Then

          translation = New Vector(-DimDep.Value, 0, 0)
          eulerAngles = New Vector((0 * Math.PI / 180.0), (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = SurfaceMatrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          oLineString3d = New Collection(Of Position)
          oLineString3d.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))

          ''The X-axis value of the positions passed is used as the direction of projection for the surface boundary.'
          shape = New Projection3d(New LineString3d(oLineString3d), New Vector(1, 0, 0), DimSThk.Value * (0.25), True)

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("SurfaceCoverBox1") = shape

        End If

        If DimSThk.Value * (0.25) > 0 Then

          ' The second plate starts where the first ends, at -DimDep - DimSThk/4, and its outline
          ' is scaled to 70% of the cover width and length.
          translation = New Vector(-DimDep.Value - DimSThk.Value * (0.25), 0, 0)
          eulerAngles = New Vector((0 * Math.PI / 180.0), (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = SurfaceMatrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          oLineString3d = New Collection(Of Position)
          oLineString3d.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
          oLineString3d.Add(New Position(0, DimSW.Value * 0.7 / 2, -(DimLen.Value * 0.7) / 2, False))
          oLineString3d.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
          oLineString3d.Add(New Position(0, -(DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2, False))
          oLineString3d.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))


          ''The X-axis value of the positions passed is used as the direction of projection for the surface boundary.'
          shape = New Projection3d(New LineString3d(oLineString3d), New Vector(1, 0, 0), DimSThk.Value * (0.25), True)

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("SurfaceCoverBox2") = shape

        End If

        If DimSThk.Value * (0.5) > 0 Then

          ' The cover cylinders are placed at x = -DimDep - DimSThk/2, the outer face of the
          ' second plate, with radius DimLen × 0.1 and length DimSThk/2. They are spaced at z =
          ' ±0.15 × DimLen, which is ±0.0194071875 with the defaults.
          translation = New Vector(-DimDep.Value - DimSThk.Value * (0.5), 0, DimLen.Value * (0.15))
          eulerAngles = New Vector((0 * Math.PI / 180.0), (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = SurfaceMatrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          shape = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, (DimLen.Value * (0.2)) / 2, DimSThk.Value * (0.5))

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("SurfaceCylinder1") = shape

        End If

        If DimSThk.Value * (0.5) > 0 Then

          translation = New Vector(-DimDep.Value - DimSThk.Value * (0.5), 0, -DimLen.Value * (0.15))
          eulerAngles = New Vector((0 * Math.PI / 180.0), (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = SurfaceMatrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          shape = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, (DimLen.Value * (0.2)) / 2, DimSThk.Value * (0.5))

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("SurfaceCylinder2") = shape

        End If

        ' Surface2Matrix is the negated shift, so the second cover set (two cylinders and two
        ' plates) repeats the first at the -DimWid/2 side with identical local placements.
        translation = New Vector(0, DimSW.Value / 2 - DimWid.Value / 2, 0)
        eulerAngles = New Vector((0 * Math.PI / 180.0), (0 * Math.PI / 180.0), (0 * Math.PI / 180.0))
        Surface2Matrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        If DimSThk.Value * (0.5) > 0 Then

          translation = New Vector(-DimDep.Value - DimSThk.Value * (0.5), 0, DimLen.Value * (0.15))
          eulerAngles = New Vector((0 * Math.PI / 180.0), (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = Surface2Matrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          shape = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, (DimLen.Value * (0.2)) / 2, DimSThk.Value * (0.5))

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("Surface2Cylinder1") = shape

        End If

        If DimSThk.Value * (0.5) > 0 Then

          translation = New Vector(-DimDep.Value - DimSThk.Value * (0.5), 0, -DimLen.Value * (0.15))
          eulerAngles = New Vector((0 * Math.PI / 180.0), (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = Surface2Matrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          shape = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, (DimLen.Value * (0.2)) / 2, DimSThk.Value * (0.5))

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("Surface2Cylinder2") = shape

        End If

        If DimSThk.Value * (0.25) > 0 Then

          translation = New Vector(-DimDep.Value, 0, 0)
          eulerAngles = New Vector((0 * Math.PI / 180.0), (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = Surface2Matrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          oLineString3d = New Collection(Of Position)
          oLineString3d.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, DimSW.Value / 2, -DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, DimSW.Value / 2, DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, -DimSW.Value / 2, DimLen.Value / 2, False))
          oLineString3d.Add(New Position(0, -DimSW.Value / 2, -DimLen.Value / 2, False))

          ''The X-axis value of the positions passed is used as the direction of projection for the surface boundary.'
          shape = New Projection3d(New LineString3d(oLineString3d), New Vector(1, 0, 0), DimSThk.Value * (0.25), True)

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("SurfaceCover2Box1") = shape

        End If

        If DimSThk.Value * (0.25) > 0 Then

          translation = New Vector(-DimDep.Value - DimSThk.Value * (0.25), 0, 0)
          eulerAngles = New Vector((0 * Math.PI / 180.0), (180 * Math.PI / 180.0), (0 * Math.PI / 180.0))
          transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
          transformationMatrix = Surface2Matrix * transformationMatrix

          symbolGeomHelper.SetActiveMatrix(New Matrix4X4())

          oLineString3d = New Collection(Of Position)
          oLineString3d.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))
          oLineString3d.Add(New Position(0, DimSW.Value * 0.7 / 2, -(DimLen.Value * 0.7) / 2, False))
          oLineString3d.Add(New Position(0, DimSW.Value * 0.7 / 2, DimLen.Value * 0.7 / 2, False))
          oLineString3d.Add(New Position(0, -(DimSW.Value * 0.7) / 2, DimLen.Value * 0.7 / 2, False))
          oLineString3d.Add(New Position(0, -(DimSW.Value * 0.7) / 2, -(DimLen.Value * 0.7) / 2, False))


          ''The X-axis value of the positions passed is used as the direction of projection for the surface boundary.'
          shape = New Projection3d(New LineString3d(oLineString3d), New Vector(1, 0, 0), DimSThk.Value * (0.25), True)

          shape.Transform(transformationMatrix)

          SimplePhysical.Outputs("SurfaceCover2Box2") = shape

        End If

      Catch ex As System.Exception
        ' The exception is rethrown unchanged, so any failure while creating geometry propagates
        ' to the caller.
        Throw
      End Try
    End Sub

#End Region

#Region "EvaluateAssembly"

    ''' <summary>
    ''' Each output is handled the same way. It is skipped if the user deleted it and created if it
    ''' has no output yet; otherwise its placement is recomputed unless the user controls its
    ''' behaviour. CanDeleteIndependently is then set to match that user control.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
      Try
        ' This must come first, because the cable port methods below read the equipment's part and
        ' matrix.
        _equipment = CType(Me.Occurrence, Equipment)

        If Not Me.DatumPoint1.HasBeenDeletedByUser Then
          If DatumPoint1.Output Is Nothing Then
            DatumPoint1.Output = CreateDatumPoint1()
          ElseIf Not Me.IsBehaviorControlledByUser(DatumPoint1.Output) Then
            Me.EvaluateDatumPoint1(DatumPoint1.Output)
          End If
          ' Independent deletion is allowed only while the output is under user control.
          DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
        End If

        If Not CablePort1.HasBeenDeletedByUser Then
          If CablePort1.Output Is Nothing Then
            CablePort1.Output = Me.CreateCablePort1()
          ElseIf Not Me.IsBehaviorControlledByUser(CablePort1.Output) Then
            Me.EvaluateCablePort1(CablePort1.Output)
          End If
          CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
        End If

        If Not CablePort2.HasBeenDeletedByUser Then
          If CablePort2.Output Is Nothing Then
            CablePort2.Output = Me.CreateCablePort2()
          ElseIf Not Me.IsBehaviorControlledByUser(CablePort2.Output) Then
            Me.EvaluateCablePort2(CablePort2.Output)
          End If
          CablePort2.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort2.Output)
        End If

        ' Runs after every surviving output has been created or updated.
        EvaluateWeightCG(Me.Occurrence)

      Catch ex As System.Exception
        Throw
      End Try
    End Sub

#End Region

#Region "Cable Ports"

    ''' <summary>
    ''' Creates the Cable Port 1 output
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
      ' The port is identified by index 1 and the equipment's part number. It is evaluated
      ' straight away, so a new port starts with its computed location and normal.
      Dim cablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
      cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
      Dim businessObject As BusinessObject = cablePort
      EvaluateCablePort1(businessObject)

      Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates the Cable Port 1 output
    ''' </summary>
    ''' <param name="businessObject">The Cable Port 1 output</param>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
      Dim cablePort = DirectCast(businessObject, CablePort)

      ' The placement type is set to DoNotEvaluate on every evaluation. The location and normal
      ' are then assigned directly from the computed matrix.
      cablePort.PortConstraint.PortPlacementType = PortPlacementType.DoNotEvaluate

      ' This is the same translation and 90° Y turn as HubCylinder1, giving a local origin of
      ' (-0.01905, 0, 0.085328125) with the defaults.
      Dim translation = New Vector(-DimHubDist.Value, 0, ((DimLen.Value + ((2.0) * DimHubH.Value)) / 2))
      Dim eulerAngles = New Vector((0 * Math.PI / 180.0), (90 * Math.PI / 180.0), (0 * Math.PI / 180.0))
      ' Composing with _equipment.Matrix carries the local placement into the equipment's global
      ' frame. Its origin becomes the port location and its X axis the port normal.
      Dim transformationMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

      cablePort.Location = transformationMatrix.Origin
      cablePort.NormalVector = transformationMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the Cable Port 2 output
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
      ' Port index 2; otherwise created exactly like port 1.
      Dim cablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
      cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output
      Dim businessObject As BusinessObject = cablePort
      EvaluateCablePort2(businessObject)

      Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates the Cable Port 2 output
    ''' </summary>
    ''' <param name="businessObject">The Cable Port 2 output</param>
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)
      Dim cablePort = DirectCast(businessObject, CablePort)

      cablePort.PortConstraint.PortPlacementType = PortPlacementType.DoNotEvaluate

      ' Mirrors port 1 along z: the local origin is (-0.01905, 0, -0.085328125) with the defaults.
      ' The rotation, and therefore the local X axis used as the normal, is the same 90° Y turn as
      ' port 1.
      Dim translation = New Vector(-DimHubDist.Value, 0, ((-DimLen.Value - ((2.0) * DimHubH.Value)) / 2))
      Dim eulerAngles = New Vector((0 * Math.PI / 180.0), (90 * Math.PI / 180.0), (0 * Math.PI / 180.0))
      Dim transformationMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

      cablePort.Location = transformationMatrix.Origin
      cablePort.NormalVector = transformationMatrix.XAxis
    End Sub

#End Region

#Region "Datum Point"

    ''' <summary>
    ''' Creates the Datum Point 1 output
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
      Dim position = New Ingr.SP3D.Common.Middle.Position(0, 0, 0)

      ' The datum shape is created at the origin in the Design aspect with no axis direction. It
      ' is then evaluated, so its position relative to the parent is set at once.
      Dim shape As GenericShape = Me.CreateDatumShape("DatumPoint1", AspectID.Design, AxisDirection.None, position, False)
      Dim businessObject As BusinessObject = shape
      EvaluateDatumPoint1(businessObject)

      Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates the Datum Point 1 output
    ''' </summary>
    ''' <param name="businessObject">The Datum Point 1 output</param>
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
      Dim shape As GenericShape = DirectCast(businessObject, GenericShape)
      Dim position = New Ingr.SP3D.Common.Middle.Position(0, 0, 0)

      ' Each re-evaluation pins the datum back to the parent's origin.
      Me.SetChildPositonRelativeToParent(shape, position)
    End Sub

#End Region

#Region "Helper Methods"


    ''' <summary>
    '''     The ArcTan methods allows for the tangent inverse to be computed.  By
    '''     passing a double value d, ArcTan calculates the arctangent of d and returns
    '''     an equivalent angle value within the range of negative pi/2 and positive
    '''     pi/2.
    ''' </summary>
    ''' <param name="d">
    '''     d represents the double value to pass to the ArcTan method in order to perform the arctangent calculation
    ''' </param>
    ''' <returns>
    '''     ArcTan returns a double value representing the angle measured in radians
    ''' </returns>
    Private Function ArcTan(ByVal d As Double) As Double
      Return Math.Atan(d)
    End Function
#End Region

    ''' <summary>
    ''' Called last by EvaluateAssembly with the occurrence; its body takes no action.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
  End Class
