' Defines a parametric equipment symbol that builds a stack of solids placed at negative Z below
' its origin. The stack holds a cone with a small tip, two opposed hat cylinders, four tapered
' hinge plates, a housing cylinder, a thin disc and an elliptical dish, all sized from five
' catalog dimensions. The symbol also owns two assembly children, a datum point and a cable port.
' The overrides ConstructOutputs and EvaluateAssembly produce the Physical aspect bodies and the
' children, and both use GetTransformationMatrix to turn a translation and Euler angles into a
' Matrix4X4. EvaluateAssembly must store the occurrence in _equipment before the cable port
' methods run, because they read its part number and matrix. The bodies are placed in the symbol's
' local frame, while the cable port is placed through the equipment's own matrix.
Imports System
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' Several physical bodies in ConstructOutputs are emitted only when a size test passes, so the set
''' of named outputs in the Physical aspect depends on the input values.
''' </summary>
<SymbolVersion("1.0.0.0"), VariableOutputs(), CacheOption(CType(4, CacheOptionType))> _
Public Class VMVLConePendantL : Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition : Implements ICustomWeightCG

  ''' <summary>
  ''' Holds the occurrence, cached at the start of EvaluateAssembly. CreateCablePort1 and
  ''' EvaluateCablePort1 read its part number and matrix, so they may only run after that
  ''' assignment.
  ''' </summary>
  Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment

#Region "Inputs"

  ''' <summary>
  ''' Catalog part input at index 1. The five dimension inputs follow at indices 2 to 6, and the
  ''' last argument of each InputDouble is its default value.
  ''' </summary>
  <InputCatalogPart(1)> _
  Public InputCatalogPart As InputCatalogPart

  ''' <summary>
  ''' DimHatDep (H below) drives most vertical sizes: cone and tip lengths, the two hat cylinders
  ''' (each H/3), hinge heights and offsets, and the start of the housing. With the default
  ''' 0.157988, H/3 is about 0.052663 and H/12 about 0.013166.
  ''' </summary>
  <InputDouble(2, "DimHatDep", "Hat Depth", 0.157988)> _
  Public DimHatDep As InputDouble

  ''' <summary>
  ''' Used only in the hinges, as (DimHatWid − DimHeadDia)/2, the amount the hat width exceeds the
  ''' head diameter on each side. The defaults give (0.295148 − 0.258572)/2 = 0.018288.
  ''' </summary>
  <InputDouble(3, "DimHatWid", "Hat Width", 0.295148)> _
  Public DimHatWid As InputDouble

  ''' <summary>
  ''' Total depth of the stack: the housing, lumenaire disc and LED dish are sized and placed from
  ''' it so that the dish ends at z = −DimHeadDep.
  ''' </summary>
  <InputDouble(4, "DimHeadDep", "Head Depth", 0.354584)> _
  Public DimHeadDep As InputDouble

  ''' <summary>
  ''' Sets the cone base and hat radius (half of it), the lower hat (0.98 of that radius), the
  ''' lumenaire (0.9), the LED dish (0.8) and the hinge radial offsets.
  ''' </summary>
  <InputDouble(5, "DimHeadDia", "Head Diameter", 0.258572)> _
  Public DimHeadDia As InputDouble

  ''' <summary>
  ''' Used only as the diameter of the housing cylinder.
  ''' </summary>
  <InputDouble(6, "DimHousDia", "Housing Diameter", 0.381254)> _
  Public DimHousDia As InputDouble

#End Region

#Region "Outputs"

  ''' <summary>
  ''' Datum shape child, created and refreshed in the Datum Point 1 regions; the property status is
  ''' a cast framework enum value passed as it stands.
  ''' </summary>
  <AssemblyOutput(1, "DatumPoint1")> _
  <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))> _
  Public DatumPoint1 As AssemblyOutput

  ''' <summary>
  ''' Cable port child, built by CreateCablePort1 and re-placed by EvaluateCablePort1.
  ''' </summary>
  <AssemblyOutput(2, "CablePort1")> _
  <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))> _
  Public CablePort1 As AssemblyOutput

#End Region

#Region "Aspects"

  ''' <summary>
  ''' ConstructOutputs stores every body in this aspect's Outputs under a string key (Cone, Hat,
  ''' HingeLower1 and so on), and these keys name the bodies.
  ''' </summary>
  <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
  Public SimplePhysical As AspectDefinition

#End Region

  ''' <summary>
  ''' Plain-field snapshot of a PipePortDef's end, flange, liner, rating and schedule data.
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
    ''' Copies each property one to one, with one exception. FlangeProjection and SeatingDepth take
    ''' the combined projection/offset and depth values only when TerminationClass is 5 and are 0.0
    ''' for any other class. The combined fields themselves are always copied.
    ''' </summary>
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
      FlowDirection = pipePortDef.FlowDirection
      ID = pipePortDef.Id
      LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
      LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
      ' NPD is split into its numeric size and its unit string; the size alone does not say which
      ' units it is in.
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
  ''' Builds a 4×4 placement from a translation and three rotation angles in radians. It first forms
  ''' a unit quaternion from the half-angle sines and cosines, then expands that quaternion into the
  ''' nine rotation entries. Zero angles give sines of 0 and cosines of 1, so w = x = y = 0 and z =
  ''' 1, and the result is the identity plus the translation.
  ''' </summary>
  Private Function GetTransformationMatrix(ByVal translation As Ingr.SP3D.Common.Middle.Vector, ByVal eulerAngles As Ingr.SP3D.Common.Middle.Vector)
    ' Half angles are needed because a quaternion for a rotation θ carries sin(θ/2) and cos(θ/2).
    ' Y feeds s0/c0, Z feeds s1/c1 and X feeds s2/c2.
    Dim s0 As Double = System.Math.Sin(eulerAngles.Y / 2.0)
    Dim c0 As Double = System.Math.Cos(eulerAngles.Y / 2.0)
    Dim s1 As Double = System.Math.Sin(eulerAngles.Z / 2.0)
    Dim c1 As Double = System.Math.Cos(eulerAngles.Z / 2.0)
    Dim s2 As Double = System.Math.Sin(eulerAngles.X / 2.0)
    Dim c2 As Double = System.Math.Cos(eulerAngles.X / 2.0)

    Dim c0_c1 As Double = c0 * c1
    Dim s0_s1 As Double = s0 * s1

    ' In the expansion below, z plays the scalar role, while w, x and y are the components tied to
    ' the first, second and third axes.
    Dim w As Double = s2 * c0_c1 - c2 * s0_s1
    Dim x As Double = c2 * s0 * c1 + s2 * c0 * s1
    Dim y As Double = c2 * c0 * s1 - s2 * s0 * c1
    Dim z As Double = c2 * c0_c1 + s2 * s0_s1

    Dim rotationMatrix As New Matrix4X4

    ' Worked example: angles (0, π/2, 0) give s0 = c0 ≈ 0.7071 with the other sines 0, so w = y =
    ' 0 and x = z ≈ 0.7071. Entries 0–2 become (0, 0, −1), entries 4–6 stay (0, 1, 0) and entries
    ' 8–10 become (1, 0, 0). With −π/2 the first and third rows flip to (0, 0, 1) and (−1, 0, 0).
    rotationMatrix.SetIndexValue(0, z * z + w * w - x * x - y * y)
    rotationMatrix.SetIndexValue(1, 2 * w * x + 2 * z * y)
    rotationMatrix.SetIndexValue(2, 2 * w * y - 2 * z * x)
    rotationMatrix.SetIndexValue(3, 0)

    rotationMatrix.SetIndexValue(4, 2 * w * x - 2 * z * y)
    rotationMatrix.SetIndexValue(5, z * z - w * w + x * x - y * y)
    rotationMatrix.SetIndexValue(6, 2 * x * y + 2 * z * w)
    rotationMatrix.SetIndexValue(7, 0)

    rotationMatrix.SetIndexValue(8, 2 * w * y + 2 * z * x)
    rotationMatrix.SetIndexValue(9, 2 * x * y - 2 * z * w)
    rotationMatrix.SetIndexValue(10, z * z - w * w - x * x + y * y)
    rotationMatrix.SetIndexValue(11, 0)

    ' Translation goes in entries 12–14 with entry 15 set to 1, after the three rotation rows.
    rotationMatrix.SetIndexValue(12, translation.X)
    rotationMatrix.SetIndexValue(13, translation.Y)
    rotationMatrix.SetIndexValue(14, translation.Z)
    rotationMatrix.SetIndexValue(15, 1)

    Return rotationMatrix

  End Function

  ''' <summary>
  ''' Builds the Physical aspect bodies, each by the same steps. Each step picks a translation and
  ''' Euler angles, turns them into a matrix and premultiplies it by myMatrix. It then builds the
  ''' primitive through the helper (or as a Ruled3d), moves it with Transform and stores it under
  ''' its name.
  ''' </summary>
  Protected Overrides Sub ConstructOutputs()

    Try

      Dim symbolGeometryHelper As SymbolGeometryHelper

      symbolGeometryHelper = New SymbolGeometryHelper()
      Dim myTranslationMatrix As New Matrix4X4
      Dim myMatrix As New Matrix4X4
      Dim myTranslation As New Vector(0, 0, 0)
      Dim myAngles As New Vector(0, 0, 0)
      ' myMatrix is the identity here, so premultiplying by it leaves each piece's own placement
      ' unchanged. A non-zero translation or angle here would move every body together.
      myMatrix = GetTransformationMatrix(myTranslation, myAngles)

      Dim body As Boolean = True

      Dim bodyLocal As Ingr.SP3D.Common.Middle.Geometry3d
      'Physical Aspect

      ' Cone
      myTranslation = New Vector(0, 0, -DimHatDep.Value * 0.6666666666666666)
      ' Cone placed at z = −(2/3)·H with a −π/2 Y rotation, whose first row is (0, 0, 1). Its
      ' length (2/3)·H − 0.02·H leaves exactly 0.02·H to the origin, which is the cone tip's
      ' length. With the default H, the cone sits at −0.105325 with a length of about 0.102166.
      myAngles = New Vector(0, Math.PI / -2, 0)
      myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
      myTranslationMatrix = myMatrix * myTranslationMatrix
      ' Resets the helper's active matrix to a new Matrix4X4 before each primitive, so nothing
      ' carries over from the previous body and placement comes only from the Transform call after
      ' creation.
      symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
      ' Takes the radii DimHeadDia/2 and 0.0127, the length above and a final 0. The 0.0127
      ' matches the cone tip cylinder's radius.
      bodyLocal = symbolGeometryHelper.CreateEccentricCone(MyBase.OccurrenceConnection, DimHeadDia.Value / 2, 0.0127, DimHatDep.Value * 0.6666666666666666 - DimHatDep.Value * 0.02, 0)
      bodyLocal.Transform(myTranslationMatrix)
      SimplePhysical.Outputs("Cone") = bodyLocal
      ' Cone Tip
      If DimHatDep.Value * 0.02 > 0 Then
        ' Cone tip: a cylinder of radius 0.0127 and length 0.02·H at the origin, with the +π/2
        ' rotation whose first row is (0, 0, −1). It is made only when DimHatDep is positive.
        myTranslation = New Vector(0, 0, 0)
        myAngles = New Vector(0, Math.PI / 2, 0)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        bodyLocal = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, 0.0127, DimHatDep.Value * 0.02)
        bodyLocal.Transform(myTranslationMatrix)
        SimplePhysical.Outputs("ConeTip") = bodyLocal
      End If
      ' Hat
      If DimHatDep.Value / 3 > 0 Then
        ' Hat: a cylinder of radius DimHeadDia/2 and length H/3 starting at z = −H with a −π/2
        ' rotation. The lower hat starts from the same plane with +π/2, so the two point opposite
        ' ways from z = −H. Both are skipped whenever DimHatDep is not positive.
        myTranslation = New Vector(0, 0, -DimHatDep.Value)
        myAngles = New Vector(0, Math.PI / -2, 0)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        bodyLocal = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimHeadDia.Value / 2, DimHatDep.Value / 3)
        bodyLocal.Transform(myTranslationMatrix)
        SimplePhysical.Outputs("Hat") = bodyLocal
      End If
      ' Hat Lower
      If DimHatDep.Value / 3 > 0 Then
        ' Lower hat: same start plane and length as the hat, but with a slightly smaller radius,
        ' 0.98·DimHeadDia/2 (default 0.126700 against 0.129286).
        myTranslation = New Vector(0, 0, -DimHatDep.Value)
        myAngles = New Vector(0, Math.PI / 2, 0)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        bodyLocal = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimHeadDia.Value * 0.98 / 2, DimHatDep.Value / 3)
        bodyLocal.Transform(myTranslationMatrix)
        SimplePhysical.Outputs("HatLower") = bodyLocal
      End If
      ' Hinge Lower 1
      If True Then
        ' Lower hinge 1 sits on the lower hat's rim, at y = 0.98·DimHeadDia/2 (default 0.126700)
        ' and z = −(H + H/12) (default −0.171154). It is rotated π about X and π/2 about Z.
        myTranslation = New Vector(0, DimHeadDia.Value / 2 * 0.98, -(DimHatDep.Value + DimHatDep.Value / 3 / 4))
        myAngles = New Vector(Math.PI, 0, Math.PI / 2)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        ' Outer profile: a closed rectangle of five points, the last repeating the first. It is
        ' 0.0254 wide in x and 0.00635 tall in y (from −H/12 to 0.00635 − H/12) and lies at z =
        ' (DimHatWid − DimHeadDia)/2 + 0.02·DimHeadDia/2. The defaults give 0.018288 + 0.002586 =
        ' 0.020874.
        Dim collection As Collection(Of Position) = New Collection(Of Position)
        collection.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        collection.Add(New Position(-0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        collection.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 3 / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        collection.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 3 / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        collection.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        ' Inner profile: a closed rectangle of the same width but the full height H/6 (y = ±H/12,
        ' default ±0.013166) at z = 0. The ruled surface therefore tapers from this end to the
        ' thin outer strip.
        Dim collection2 As Collection(Of Position) = New Collection(Of Position)
        collection2.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        collection2.Add(New Position(-0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        collection2.Add(New Position(-0.0127, DimHatDep.Value / 3 / 2 / 2, 0))
        collection2.Add(New Position(0.0127, DimHatDep.Value / 3 / 2 / 2, 0))
        collection2.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        Dim curve1 As ICurve = New Ingr.SP3D.Common.Middle.LineString3d(collection)
        Dim curve2 As ICurve = New Ingr.SP3D.Common.Middle.LineString3d(collection2)
        ' Both profiles have five matching points in the same corner order, so Ruled3d joins
        ' corresponding corners; the True argument is passed as it stands.
        bodyLocal = New Ingr.SP3D.Common.Middle.Ruled3d(curve1, curve2, True)
        ' The fixed array is a pure axis permutation (each row holds a single 1, with no
        ' translation). It is combined with the placement matrix, so the profiles are written in
        ' its permuted axes.
        bodyLocal.Transform(myTranslationMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
        SimplePhysical.Outputs("HingeLower1") = bodyLocal
      End If
      ' Hinge Lower 2
      If True Then
        ' Mirror of lower hinge 1: same profiles, but with the opposite y and a Z angle of −π/2,
        ' so the pair sits on opposite sides of the head.
        myTranslation = New Vector(0, DimHeadDia.Value / 2 * 0.98 * -1, -(DimHatDep.Value + DimHatDep.Value / 3 / 4))
        myAngles = New Vector(Math.PI, 0, Math.PI / -2)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        Dim collection As Collection(Of Position) = New Collection(Of Position)
        collection.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        collection.Add(New Position(-0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        collection.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 3 / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        collection.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 3 / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        collection.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
        Dim collection2 As Collection(Of Position) = New Collection(Of Position)
        collection2.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        collection2.Add(New Position(-0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        collection2.Add(New Position(-0.0127, DimHatDep.Value / 3 / 2 / 2, 0))
        collection2.Add(New Position(0.0127, DimHatDep.Value / 3 / 2 / 2, 0))
        collection2.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        Dim curve1 As ICurve = New Ingr.SP3D.Common.Middle.LineString3d(collection)
        Dim curve2 As ICurve = New Ingr.SP3D.Common.Middle.LineString3d(collection2)
        bodyLocal = New Ingr.SP3D.Common.Middle.Ruled3d(curve1, curve2, True)
        bodyLocal.Transform(myTranslationMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
        SimplePhysical.Outputs("HingeLower2") = bodyLocal
      End If
      ' Hinge Upper 1
      If True Then
        ' The upper hinges sit on the hat instead, with radius factor 0.99 and z = −(H − H/12)
        ' (default −0.144822), and have no X rotation. Their outer profile reaches less far, using
        ' 0.01·DimHeadDia/2, so its z is 0.018288 + 0.001293 = 0.019581 by default.
        myTranslation = New Vector(0, DimHeadDia.Value / 2 * 0.99, -(DimHatDep.Value - DimHatDep.Value / 3 / 4))
        myAngles = New Vector(0, 0, Math.PI / 2)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        Dim collection As Collection(Of Position) = New Collection(Of Position)
        collection.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        collection.Add(New Position(-0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        collection.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 3 / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        collection.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 3 / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        collection.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        Dim collection2 As Collection(Of Position) = New Collection(Of Position)
        collection2.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        collection2.Add(New Position(-0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        collection2.Add(New Position(-0.0127, DimHatDep.Value / 3 / 2 / 2, 0))
        collection2.Add(New Position(0.0127, DimHatDep.Value / 3 / 2 / 2, 0))
        collection2.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        Dim curve1 As ICurve = New Ingr.SP3D.Common.Middle.LineString3d(collection)
        Dim curve2 As ICurve = New Ingr.SP3D.Common.Middle.LineString3d(collection2)
        bodyLocal = New Ingr.SP3D.Common.Middle.Ruled3d(curve1, curve2, True)
        bodyLocal.Transform(myTranslationMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
        SimplePhysical.Outputs("HingeUpper1") = bodyLocal
      End If
      ' Hinge Upper 2
      If True Then
        ' Mirror of upper hinge 1, with −y and a Z angle of −π/2.
        myTranslation = New Vector(0, (-DimHeadDia.Value / 2) * 0.99, -(DimHatDep.Value - DimHatDep.Value / 3 / 4))
        myAngles = New Vector(0, 0, Math.PI / -2)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        Dim collection As Collection(Of Position) = New Collection(Of Position)
        collection.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        collection.Add(New Position(-0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        collection.Add(New Position(-0.0127, 0.00635 - DimHatDep.Value / 3 / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        collection.Add(New Position(0.0127, 0.00635 - DimHatDep.Value / 3 / 2 / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        collection.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2 + 0, (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
        Dim collection2 As Collection(Of Position) = New Collection(Of Position)
        collection2.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        collection2.Add(New Position(-0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        collection2.Add(New Position(-0.0127, DimHatDep.Value / 3 / 2 / 2, 0))
        collection2.Add(New Position(0.0127, DimHatDep.Value / 3 / 2 / 2, 0))
        collection2.Add(New Position(0.0127, (-DimHatDep.Value / 3 / 2) / 2, 0))
        Dim curve1 As ICurve = New Ingr.SP3D.Common.Middle.LineString3d(collection)
        Dim curve2 As ICurve = New Ingr.SP3D.Common.Middle.LineString3d(collection2)
        bodyLocal = New Ingr.SP3D.Common.Middle.Ruled3d(curve1, curve2, True)
        bodyLocal.Transform(myTranslationMatrix * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
        SimplePhysical.Outputs("HingeUpper2") = bodyLocal
      End If
      ' Housing
      If DimHeadDep.Value - (DimHatDep.Value + DimHatDep.Value * 0.3333333333333333 + DimHatDep.Value * 0.25) > 0 Then
        ' Housing: starts at z = −(4/3)·H, below the lower hat, with diameter DimHousDia and
        ' length DimHeadDep − (19/12)·H. It is skipped when that length is not positive. The
        ' defaults give a start at −0.210651 and a length of 0.354584 − 0.250148 = 0.104436,
        ' ending at −0.315087.
        myTranslation = New Vector(0, 0, -(DimHatDep.Value + DimHatDep.Value * 0.3333333333333333))
        myAngles = New Vector(0, Math.PI / 2, 0)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        bodyLocal = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimHousDia.Value / 2, DimHeadDep.Value - (DimHatDep.Value + DimHatDep.Value * 0.3333333333333333 + DimHatDep.Value * 0.25))
        bodyLocal.Transform(myTranslationMatrix)
        SimplePhysical.Outputs("Housing") = bodyLocal
      End If
      ' LED
      If True Then
        ' LED: the offset terms cancel to −(DimHeadDep − 0.2·H), which is −0.322986 by default.
        ' With its 0.2·H size (0.031598) the dish reaches −DimHeadDep exactly. It is always made,
        ' even when the housing is skipped.
        myTranslation = New Vector(0, 0, -(DimHatDep.Value + DimHatDep.Value * 0.3333333333333333 + DimHatDep.Value * 0.2 + (DimHeadDep.Value - (DimHatDep.Value + DimHatDep.Value * 0.3333333333333333 + DimHatDep.Value * 0.4))))
        myAngles = New Vector(0, Math.PI / 2, 0)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        bodyLocal = symbolGeometryHelper.CreateEllipticalDish(MyBase.OccurrenceConnection, DimHeadDia.Value * 0.8 / 2, DimHatDep.Value * 0.2, DimHatDep.Value * 0.2)
        bodyLocal.Transform(myTranslationMatrix)
        SimplePhysical.Outputs("LED") = bodyLocal
      End If
      ' Lumanaire 1
      If DimHatDep.Value * 0.05 > 0 Then
        ' Lumenaire 1: its offset cancels to −(DimHeadDep − H/4), where the housing ends (default
        ' −0.315087). Its 0.05·H length (0.007899) brings it to −(DimHeadDep − 0.2·H), the LED's
        ' start. It is made only when DimHatDep is positive.
        myTranslation = New Vector(0, 0, -(DimHatDep.Value + DimHatDep.Value * 0.3333333333333333 + (DimHeadDep.Value - (DimHatDep.Value + DimHatDep.Value * 0.3333333333333333 + DimHatDep.Value * 0.25))))
        myAngles = New Vector(0, Math.PI / 2, 0)
        myTranslationMatrix = GetTransformationMatrix(myTranslation, myAngles)
        myTranslationMatrix = myMatrix * myTranslationMatrix
        symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
        bodyLocal = symbolGeometryHelper.CreateCylinder(MyBase.OccurrenceConnection, DimHeadDia.Value * 0.9 / 2, DimHatDep.Value * 0.05)
        bodyLocal.Transform(myTranslationMatrix)
        SimplePhysical.Outputs("Lumenaire1") = bodyLocal
      End If

      myTranslation = New Vector(0, 0, 0)
      myAngles = New Vector(0, 0, 0)
      myMatrix = GetTransformationMatrix(myTranslation, myAngles)
      myTranslation = New Vector(0, 0, 0)
      myAngles = New Vector(0, 0, 0)
      myMatrix = GetTransformationMatrix(myTranslation, myAngles)
      myTranslation = New Vector(0, 0, 0)
      myAngles = New Vector(0, 0, 0)
      myMatrix = GetTransformationMatrix(myTranslation, myAngles)
      myTranslation = New Vector(0, 0, 0)
      myAngles = New Vector(0, 0, 0)
      myMatrix = GetTransformationMatrix(myTranslation, myAngles)
      myTranslation = New Vector(0, 0, 0)
      myAngles = New Vector(0, 0, 0)
      myMatrix = GetTransformationMatrix(myTranslation, myAngles)
      myTranslation = New Vector(0, 0, 0)
      myAngles = New Vector(0, 0, 0)
      myMatrix = GetTransformationMatrix(myTranslation, myAngles)


    Catch ex As Exception
      ' A bare Throw rethrows the original exception with its stack trace intact.
      Throw

    End Try

  End Sub

  ''' <summary>
  ''' Creates or refreshes the two assembly children by one rule. A child the user deleted is left
  ''' alone, and a missing one is created. An existing child is re-placed only while its behaviour
  ''' is not user-controlled. It may be deleted on its own exactly when it is user-controlled.
  ''' </summary>
  Public Overrides Sub EvaluateAssembly()

    Try

      ' Must come first, because the cable port methods dereference _equipment.
      _equipment = Occurrence

#Region "Datum Point 1"

      If Not DatumPoint1.HasBeenDeletedByUser Then
        If DatumPoint1.Output Is Nothing Then
          ' Creation also runs EvaluateDatumPoint1, so a new datum and a refreshed one end up
          ' placed the same way.
          DatumPoint1.Output = CreateDatumPoint1()
        ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
          EvaluateDatumPoint1(DatumPoint1.Output)
        End If
        DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
      End If

#End Region

#Region "Cable Port 1"

      If Not CablePort1.HasBeenDeletedByUser Then
        If CablePort1.Output Is Nothing Then
          CablePort1.Output = CreateCablePort1()
        ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
          EvaluateCablePort1(CablePort1.Output)
        End If
        CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
      End If

#End Region

      EvaluateWeightCG(Occurrence)

    Catch ex As Exception
      Throw

    End Try

  End Sub

#Region "Cable Port 1"

  ''' <summary>
  ''' Makes cable port number 1 for the occurrence's part number and ties its constraint's reference
  ''' geometry to the CablePort1 output's current value. It then runs EvaluateCablePort1, so a new
  ''' port is placed exactly as later refreshes place it.
  ''' </summary>
  Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
    Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
    cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output
    Dim businessObject As BusinessObject = cablePort
    EvaluateCablePort1(businessObject)
    Return businessObject
  End Function

  Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
    Dim cablePort As CablePort = CType(businessObject, CablePort)
    ' The placement type is a cast framework enum value passed as it stands; the location and
    ' normal set below give the actual position.
    cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)
    Dim myTranslation As New Vector(0, 0, 0)
    Dim myAngles As New Vector(0, Math.PI / 2, 0)
    ' The local matrix has zero translation and a +π/2 Y rotation, so its first row is (0, 0, −1).
    ' Location takes the origin of the product with the equipment matrix and NormalVector its X
    ' axis, so moving or turning the equipment carries the port with it.
    Dim matrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(myTranslation, myAngles)
    cablePort.Location = matrix.Origin
    cablePort.NormalVector = matrix.XAxis

  End Sub

#End Region

#Region "Datum Point 1"

  ''' <summary>
  ''' Creates the datum shape at the local origin, using the cast aspect value 256 and axis
  ''' direction 0 as they stand, then places it through EvaluateDatumPoint1.
  ''' </summary>
  Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
    Dim position As Position = New Position(0.0, 0.0, 0.0)
    Dim datumPoint1 As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), position, False)
    Dim businessObject As Ingr.SP3D.Common.Middle.BusinessObject = datumPoint1
    EvaluateDatumPoint1(businessObject)
    Return businessObject
  End Function

  Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
    Dim datumPoint1 As GenericShape = CType(businessObject, GenericShape)
    Dim position As Position = New Position(0.0, 0.0, 0.0)
    ' Re-pins the datum at (0, 0, 0) relative to the parent equipment on every evaluation that is
    ' not user-controlled.
    SetChildPositonRelativeToParent(datumPoint1, position)
  End Sub

#End Region

  ''' <summary>
  ''' Thin wrapper over Math.Atan; the result is in radians, between −π/2 and π/2.
  ''' </summary>
  Private Function ArcTan(ByVal d As Double) As Double
    Return System.Math.Atan(d)

  End Function

  Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG


  End Sub
End Class
