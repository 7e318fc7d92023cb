' Builds a parametric equipment symbol from twelve length inputs and then keeps its datum point
' and three cable ports up to date. ConstructOutputs fills the Physical aspect in one pass: two
' mirrored bracket sets (a bend, two plates and two hex nuts each) at plus and minus half of
' DimFMGap, then a stack of rectangular bodies, a half-cylinder cap and two end cones under the
' origin. EvaluateAssembly runs separately, caching the occurrence in _equipment before any cable
' port method reads it, and creates or re-places the datum and ports. Every placement in both
' paths comes from GetTransformationMatrix, so both paths share its matrix layout.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

''' <summary>
''' Non-cached, variable-output symbol. ConstructOutputs adds Physical outputs by string key and
''' skips several of them when their size guard fails, so the set of outputs differs between input
''' values.
''' </summary>
<CacheOption(CacheOptionType.NonCached), VariableOutputs()>
<SymbolVersion("1.0.0.0")>
Public Class MLLA_FMS

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Private class PipingPort "

    Private Class PipingPort
        Public EndPractice As Long
        Public EndPreparation As Long
        Public EndStandard As Long
        Public FlangeOrHubOutsideDiameter As Double
        Public FlangeOrHubThickness As Double
        Public FlangeOrMechanicalGrooveWidth As Double
        Public FlangeProjection As Double ' TR-CP-72991 changing this to be property supported by UI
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
        Public SeatingDepth As Double ' TR-CP-72991 changing this to be custom property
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

            If pipePortDef.TerminationClass = TerminationClassType.Flanged Then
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

#Region " Member Variables "

    ''' <summary>
    ''' Assigned from Occurrence at the start of EvaluateAssembly and read by every CreateCablePortN
    ''' and EvaluateCablePortN for the part number and the placement matrix. Those methods therefore
    ''' rely on EvaluateAssembly having set it first; ConstructOutputs never reads it.
    ''' </summary>
    Private _equipment As Equipment

#End Region

#Region " Inputs "

    ''' <summary>
    ''' Input 1 is the catalog part, and the dimension inputs below are numbered 2 to 13. Each
    ''' attribute gives the input's index, name, description and default value. Every default is a
    ''' small length, such as 0.61595 for DimFMGap, so the geometry built from them shares one unit.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Sets the widths across Y. Bracket profiles span plus and minus 0.8 times this value, the
    ''' nuts sit at plus and minus half of it, and the LED body half-width is 0.8 times it. The port
    ''' cones use 0.25 and 0.3 times it. With 0.0508 the brackets are 0.08128 wide and the nuts sit
    ''' at y = ±0.0254.
    ''' </summary>
    <InputDouble(2, "DimBMGap1", "Body Mount Gap 1", 0.0508)>
    Public DimBMGap1 As InputDouble
    ''' <summary>
    ''' Sets lengths along X: the LED body is 1.1 times this value long (0.579755 by default) and
    ''' the potting body 1.13 times (0.5955665). It also enters the port cone length as (DimLength −
    ''' 1.1 × DimBMGap2) / 2.
    ''' </summary>
    <InputDouble(3, "DimBMGap2", "Body Mount Gap 2", 0.52705)>
    Public DimBMGap2 As InputDouble
    ''' <summary>
    ''' Sets the bracket offsets along X from each side frame. Upper plates sit at −0.3 times this
    ''' value, flush plates at −0.7 times and nuts at −1.0 times; with 0.04445 these are −0.013335,
    ''' −0.031115 and −0.04445. It also sets the bend's run (0.4 times) and the plate profile
    ''' heights (0.4 and 0.6 times).
    ''' </summary>
    <InputDouble(4, "DimBracketMtGap", "Bracket Mount Gap", 0.04445)>
    Public DimBracketMtGap As InputDouble
    ''' <summary>
    ''' Plate thickness and the wall thickness of each bend profile. Both plate blocks are skipped
    ''' when this is zero or negative, but the nuts still use it for their height above the plates.
    ''' </summary>
    <InputDouble(5, "DimBracketThk", "Bracket Thickness", 0.00508)>
    Public DimBracketThk As InputDouble
    ''' <summary>
    ''' Enters every body-stack height as −DimCPHeight plus a fraction of DimHeight, and also enters
    ''' the OACSCppBody offset. The body frame sits at −(DimFMHeight − DimCPHeight), which is
    ''' −0.03937 with the defaults.
    ''' </summary>
    <InputDouble(6, "DimCPHeight", "Conduit Port Height", 0.08382)>
    Public DimCPHeight As InputDouble
    ''' <summary>
    ''' Spacing between the two bracket sets. Side A is nested in a frame at +DimFMGap/2 and side B
    ''' in one at −DimFMGap/2, which gives ±0.307975 with the default.
    ''' </summary>
    <InputDouble(7, "DimFMGap", "Flush Mount Gap", 0.61595)>
    Public DimFMGap As InputDouble
    ''' <summary>
    ''' Only its difference from DimHeight is used: DimFMHeight − DimHeight (0.010922 by default) is
    ''' the drop from the upper plates to the flush plates. That drop is also the depth of the LED
    ''' body's top face and of cable port 3.
    ''' </summary>
    <InputDouble(8, "DimFMHeight", "Flush Mount Height", 0.12319)>
    Public DimFMHeight As InputDouble
    ''' <summary>
    ''' Besides setting the drop, it scales the body stack. From top to bottom, the LED body is 0.4
    ''' of it, the potting body 0.3, the LEDCover1 slab 0.1 and the cap radius 0.2; the LED body and
    ''' the potting body are skipped when it is zero or negative.
    ''' </summary>
    <InputDouble(9, "DimHeight", "Height", 0.112268)>
    Public DimHeight As InputDouble
    ''' <summary>
    ''' Length of the LEDCover1 footprint along X. The half-cylinder cap is 0.8 times this long,
    ''' 0.48768 with the default.
    ''' </summary>
    <InputDouble(10, "DimLEDLength", "LED Length", 0.6096)>
    Public DimLEDLength As InputDouble
    ''' <summary>
    ''' Width across Y of the LEDCover1 footprint, centred on y = 0 (±0.075311 with the default).
    ''' </summary>
    <InputDouble(11, "DimLEDWidth", "LED Width", 0.150622)>
    Public DimLEDWidth As InputDouble
    ''' <summary>
    ''' Cable ports 1 and 2 and the Port1/Port2 cones sit at ±DimLength/2 along X, which is
    ''' ±0.329438 with the default.
    ''' </summary>
    <InputDouble(12, "DimLength", "Length", 0.658876)>
    Public DimLength As InputDouble
    ''' <summary>
    ''' Width across Y of the potting body only (±0.08763 with the default).
    ''' </summary>
    <InputDouble(13, "DimWidth", "Width", 0.17526)>
    Public DimWidth As InputDouble

#End Region

#Region " Outputs and Aspects "

    ''' <summary>
    ''' Assembly outputs 1 to 4 are filled by EvaluateAssembly, not by ConstructOutputs. DatumPoint1
    ''' comes from CreateDatumPoint1 and each CablePortN from CreateCablePortN.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")>
    <CustomPropertyManagement("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3")>
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort3 As AssemblyOutput

    ''' <summary>
    ''' Every graphic from ConstructOutputs is stored in this aspect's Outputs collection under a
    ''' string key such as BracketBendA or NutB2.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

#End Region

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds a placement matrix from a translation and from rotation angles in radians about
    ''' X, Y and Z. The half angles become a quaternion in the Z, then Y, then X (yaw, pitch,
    ''' roll) form. SinY, SinZ and SinX hold the sines, and CosY, CosZ and CosX the cosines, of
    ''' half the Y, Z and X angles. The function declares no return type, so it returns Object,
    ''' and callers get a Matrix4X4 back by assignment or CType.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Set up the individual angle variables
        Dim SinY As Double = Math.Sin(eulerAngles.Y / 2)
        Dim CosY As Double = Math.Cos(eulerAngles.Y / 2)
        Dim SinZ As Double = Math.Sin(eulerAngles.Z / 2)
        Dim CosZ As Double = Math.Cos(eulerAngles.Z / 2)
        Dim SinX As Double = Math.Sin(eulerAngles.X / 2)
        Dim CosX As Double = Math.Cos(eulerAngles.X / 2)

        ' CosYCosZ is cos(Y/2)·cos(Z/2) and SinYSinZ is sin(Y/2)·sin(Z/2). Both are shared by the X
        ' and W terms.
        Dim CosYCosZ As Double = CosY * CosZ
        Dim SinYSinZ As Double = SinY * SinZ


        ' Built from products of sines and cosines of half angles, this quaternion always has unit
        ' length. The diagonal formulas below rely on that, since W² + X² − Y² − Z² equals 1 −
        ' 2(Y² + Z²) only for a unit quaternion.
        Dim QuaternionX As Double = SinX * CosYCosZ - CosX * SinYSinZ
        Dim QuaternionY As Double = CosX * SinY * CosZ + SinX * CosY * SinZ
        Dim QuaternionZ As Double = CosX * CosY * SinZ - SinX * SinY * CosZ
        Dim QuaternionW As Double = CosX * CosYCosZ + SinX * SinYSinZ

        ' Calculate the resulting matrix
        Dim mat As New Matrix4X4
        ' Indices 0–2 hold where the local X axis points, 4–6 the Y axis and 8–10 the Z axis;
        ' 12–14 hold the origin, 3, 7 and 11 are zero and 15 is one. For angles (0, 0, π/2), SinZ
        ' = CosZ ≈ 0.7071, so W = Z ≈ 0.7071 and X = Y = 0. That gives index 0 = 0, index 1 = 1
        ' and index 4 = −1, so X turns to +Y and Y to −X.
        mat.SetIndexValue(0, QuaternionW * QuaternionW + QuaternionX * QuaternionX - QuaternionY * QuaternionY - QuaternionZ * QuaternionZ)
        mat.SetIndexValue(1, 2 * QuaternionX * QuaternionY + 2 * QuaternionW * QuaternionZ)
        mat.SetIndexValue(2, 2 * QuaternionX * QuaternionZ - 2 * QuaternionW * QuaternionY)
        mat.SetIndexValue(3, 0.0)
        mat.SetIndexValue(4, 2 * QuaternionX * QuaternionY - 2 * QuaternionW * QuaternionZ)
        ' For angles (0, π/2, 0), W = Y ≈ 0.7071, so index 2 = −1 and index 8 = 1: local X turns
        ' to −Z and local Z to +X. With −π/2, local X turns to +Z. Every Projection3d below
        ' extrudes along local X, so this Y angle decides whether a part grows downward or upward.
        mat.SetIndexValue(5, QuaternionW * QuaternionW - QuaternionX * QuaternionX + QuaternionY * QuaternionY - QuaternionZ * QuaternionZ)
        mat.SetIndexValue(6, 2 * QuaternionY * QuaternionZ + 2 * QuaternionW * QuaternionX)
        mat.SetIndexValue(7, 0.0)
        mat.SetIndexValue(8, 2 * QuaternionX * QuaternionZ + 2 * QuaternionW * QuaternionY)
        mat.SetIndexValue(9, 2 * QuaternionY * QuaternionZ - 2 * QuaternionW * QuaternionX)
        mat.SetIndexValue(10, QuaternionW * QuaternionW - QuaternionX * QuaternionX - QuaternionY * QuaternionY + QuaternionZ * QuaternionZ)
        mat.SetIndexValue(11, 0.0)
        ' The translation is copied unchanged and is not rotated. Zero translation with zero
        ' angles therefore gives W = 1, X = Y = Z = 0 and the identity matrix, which is what
        ' OAMainCSMatrix always holds.
        mat.SetIndexValue(12, translation.X)
        mat.SetIndexValue(13, translation.Y)
        mat.SetIndexValue(14, translation.Z)
        mat.SetIndexValue(15, 1.0)
        Return mat
    End Function

#Region "Construct Outputs"

    ''' <summary>
    ''' Builds each part the same way: a local matrix from GetTransformationMatrix, nested in a side
    ''' or body frame and then in OAMainCSMatrix. A closed profile is drawn in the local YZ plane,
    ''' extruded along local X, transformed by the composed matrix and stored under a unique key in
    ''' SimplePhysical.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            'Create helper for symbol geometry
            Dim oSymbolGeometryHelper As New SymbolGeometryHelper

            Dim OAMatrix As New Matrix4X4
            Dim OAMainCSMatrix As New Matrix4X4
            Dim OACSFlush As New Matrix4X4
            Dim OACSBody1 As New Matrix4X4
            Dim OACSCppBody As New Matrix4X4

            '**************************************************************************
            '----------------------------COORDINATE SYSTEM-----------------------------
            '****************************************************************************

            ' Coordinate systems

            Dim Translation As New Vector(0, 0, 0)
            Dim EulerAngles As New Vector(0, 0, 0)
            ' Zero translation and angles make this the identity. Every later multiplication by
            ' OAMainCSMatrix leaves the matrix unchanged and only keeps one outer frame common to
            ' all parts.
            OAMainCSMatrix = GetTransformationMatrix(Translation, EulerAngles)

            ' flush mount csv position shifted up by half of gap so that plate is at 0,0,0
            Translation = New Vector(DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            ' Side A frame: a pure shift of +DimFMGap/2 (0.307975) along X with no rotation. All
            ' side A bends, plates and nuts are placed relative to it.
            OACSFlush = GetTransformationMatrix(Translation, EulerAngles)

            '**************************************************************************
            '-----------------------------PHYSICAL ASPECT------------------------------
            '*****************************************************************************

            '____________________________________________________________________________
            'Bracket Bends
            If DimBMGap1.Value * 1.6 > 0 Then
                ' The guard is true only for a positive DimBMGap1, which is also the bend's
                ' extrusion length. The Z quarter turn sends local X to +Y, so starting at y =
                ' −0.8 × DimBMGap1 the bend spans y = −0.04064 to +0.04064 with the defaults.
                Translation = New Vector(-DimBracketMtGap.Value * 0.3, -DimBMGap1.Value * 0.8, 0)
                EulerAngles = New Vector(0, 0, Math.PI / 2)
                Dim OABracketBendCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
                ' The part's local matrix is nested inside the side A frame first and then inside
                ' the main frame. Swapping these products would put side A parts at the B offset
                ' or rotate them about the wrong origin.
                OABracketBendCSMatrix = OACSFlush * OABracketBendCSMatrix
                OABracketBendCSMatrix = OAMainCSMatrix * OABracketBendCSMatrix

                'Set the Active position to the Coordinate System
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPos As Collection(Of Position)
                oPos = New Collection(Of Position)
                ' The profile is a slanted strip of thickness DimBracketThk joining the upper
                ' plate level z = 0 to the flush plate level −(DimFMHeight − DimHeight). With the
                ' defaults its corners are (0, 0), (0, −0.00508), (0.01778, −0.010922) and
                ' (0.01778, −0.005842). Because the quarter turn sends profile Y to −X, it runs
                ' from x = −0.013335 to −0.031115, the offsets of plates A1 and A2.
                oPos.Add(New Position(0, 0, 0))
                oPos.Add(New Position(0, 0, -DimBracketThk.Value))
                oPos.Add(New Position(0, DimBracketMtGap.Value * 0.4, -(DimFMHeight.Value - DimHeight.Value)))
                oPos.Add(New Position(0, DimBracketMtGap.Value * 0.4, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value))
                oPos.Add(New Position(0, 0, 0))

                Dim BracketBendGeom As Geometry3d = New Projection3d(New LineString3d(oPos), New Vector(1, 0, 0), DimBMGap1.Value * 1.6, True)

                'Send the geometry to the output
                BracketBendGeom.Transform(OABracketBendCSMatrix)
                SimplePhysical.Outputs("BracketBendA") = BracketBendGeom
            End If

            '-----------------------------------------------------------------------------
            'Bracket Plates
            If DimBracketThk.Value > 0 Then

                ' Upper plate at x = −0.3 × DimBracketMtGap. The Y quarter turn sends the
                ' extrusion to −Z, so the plate's top face is at z = 0 and its underside at
                ' −DimBracketThk; profile Z becomes +X.
                Translation = New Vector(-DimBracketMtGap.Value * 0.3, 0, 0)
                EulerAngles = New Vector(0, Math.PI / 2, 0)
                Dim OABracketPlateCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
                OABracketPlateCSMatrix = OACSFlush * OABracketPlateCSMatrix
                OABracketPlateCSMatrix = OAMainCSMatrix * OABracketPlateCSMatrix

                'Set the Active position to the Coordinate System
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                '-----------------------------------------------------------------------------
                'Bracket Plate A-1 (Ground Bracket Plate)
                Dim oPos As Collection(Of Position)
                oPos = New Collection(Of Position)
                ' The outline is 1.6 × DimBMGap1 wide (0.08128). Its straight sides rise to 0.4 ×
                ' DimBracketMtGap (0.01778), and chamfers narrow it to ±0.6 × DimBMGap1 at 0.6 ×
                ' DimBracketMtGap (0.02667). The final point repeats the first so the line string
                ' closes.
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, 0))

                Dim PlateGeomA1 As Geometry3d = New Projection3d(New LineString3d(oPos), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'Send the geometry to the output
                PlateGeomA1.Transform(OABracketPlateCSMatrix)
                SimplePhysical.Outputs("BracketPlateA1") = PlateGeomA1
            End If

            ' Plate A2 repeats the A1 guard in its own block, so both plates appear or vanish
            ' together for the same thickness value.
            If DimBracketThk.Value > 0 Then
                '-----------------------------------------------------------------------------
                'Bracket Plate A-2 (Flush Mount Bracket Plate)
                Translation = New Vector(-DimBracketMtGap.Value * 0.7, 0, -(DimFMHeight.Value - DimHeight.Value) +
                                         DimBracketThk.Value)
                ' The Z half turn added to the Y quarter turn flips the profile to reach toward
                ' −X, from 0.7 to 1.3 times DimBracketMtGap (−0.031115 to −0.057785), while it
                ' still extrudes downward. Starting at z = −drop + thickness (−0.005842), its
                ' underside lands exactly at −0.010922, the drop.
                EulerAngles = New Vector(0, Math.PI / 2, Math.PI)
                Dim OABracketPlateCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
                OABracketPlateCSMatrix = OACSFlush * OABracketPlateCSMatrix
                OABracketPlateCSMatrix = OAMainCSMatrix * OABracketPlateCSMatrix

                'Set the Active position to the Coordinate System
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPos As Collection(Of Position)
                oPos = New Collection(Of Position)
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, 0))

                Dim PlateGeomA2 As Geometry3d = New Projection3d(New LineString3d(oPos), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'Send the geometry to the output
                PlateGeomA2.Transform(OABracketPlateCSMatrix)
                SimplePhysical.Outputs("BracketPlateA2") = PlateGeomA2
            End If

            '-----------------------------------------------------------------------------
            'Plate A1 Nuts
            Translation = New Vector(-DimBracketMtGap.Value, DimBMGap1.Value / 2, -(DimFMHeight.Value - DimHeight.Value) +
                                     DimBracketThk.Value)
            ' The nut sits at x = −DimBracketMtGap (−0.04445), inside plate A2's span, at y =
            ' +DimBMGap1/2 and on A2's top face. The −π/2 Y angle sends the extrusion to +Z, so
            ' the 0.005-tall nut rises from the plate. Nuts have no guard and are placed even when
            ' the plates are skipped.
            EulerAngles = New Vector(0, -Math.PI / 2, 0)

            Dim OANutCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
            OANutCSMatrix = OACSFlush * OANutCSMatrix
            OANutCSMatrix = OAMainCSMatrix * OANutCSMatrix

            'Set the Active position to the Coordinate System
            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            Dim oPosArray As Collection(Of Position)
            oPosArray = New Collection(Of Position)
            ' A regular hexagon of circumradius 0.008 in the local YZ plane: the vertices at 60°
            ' steps sit at z = ±0.008, or at y = ±sin 60° × 0.008 ≈ ±0.006928 with z = ±0.004. Its
            ' size is fixed and does not scale with any input.
            oPosArray.Add(New Position(0, 0, -0.008))
            oPosArray.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            oPosArray.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            oPosArray.Add(New Position(0, 0, 0.008))
            oPosArray.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            oPosArray.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            oPosArray.Add(New Position(0, 0, -0.008))

            Dim NutGeom As Geometry3d = New Projection3d(New LineString3d(oPosArray), New Vector(1, 0, 0), 0.005, True)

            'Send the geometry to the output
            NutGeom.Transform(OANutCSMatrix)
            SimplePhysical.Outputs("NutA1") = NutGeom

            '-----------------------------------------
            'A-2 Nut
            Translation = New Vector(-DimBracketMtGap.Value, -DimBMGap1.Value / 2, -(DimFMHeight.Value - DimHeight.Value) +
                                     DimBracketThk.Value)
            ' Same nut, mirrored to y = −DimBMGap1/2, so with the defaults the two nuts are 0.0508
            ' apart across the bracket.
            EulerAngles = New Vector(0, -Math.PI / 2, 0)
            OANutCSMatrix = GetTransformationMatrix(Translation, EulerAngles)
            OANutCSMatrix = OACSFlush * OANutCSMatrix
            OANutCSMatrix = OAMainCSMatrix * OANutCSMatrix

            'Set the Active position to the Coordinate System
            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            oPosArray = New Collection(Of Position)
            oPosArray.Add(New Position(0, 0, -0.008))
            oPosArray.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            oPosArray.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            oPosArray.Add(New Position(0, 0, 0.008))
            oPosArray.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            oPosArray.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            oPosArray.Add(New Position(0, 0, -0.008))

            NutGeom = New Projection3d(New LineString3d(oPosArray), New Vector(1, 0, 0), 0.005, True)

            'Send the geometry to the output
            NutGeom.Transform(OANutCSMatrix)
            SimplePhysical.Outputs("NutA2") = NutGeom

            '-----------------------------------------------------------------------------
            '**************************************************************************
            '-----------------------------SIMPLE PHYSICAL ASPECT------------------------------
            '*****************************************************************************

            ' coordinate system.

            Translation = New Vector(-DimFMGap.Value / 2, 0, 0)
            ' Side B frame: shifted to −DimFMGap/2 and turned a half turn about Z, which reverses
            ' local +X and +Y. Reusing the side A local definitions under it gives a
            ' point-symmetric copy; for example the nuts land at x = −0.263525 where side A has
            ' +0.263525.
            EulerAngles = New Vector(0, 0, Math.PI)

            OACSBody1 = GetTransformationMatrix(Translation, EulerAngles)

            'Bracket Bends
            If DimBMGap1.Value * 1.6 > 0 Then
                ' The local translation and angles are identical to BracketBendA. Only the outer
                ' frame, OACSBody1, differs, so edits to a part's local placement must be made on
                ' both sides to keep them symmetric.
                Translation = New Vector(-DimBracketMtGap.Value * 0.3, -DimBMGap1.Value * 0.8, 0)
                EulerAngles = New Vector(0, 0, Math.PI / 2)
                Dim OABracketBendCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
                OABracketBendCSMatrix = OACSBody1 * OABracketBendCSMatrix
                OABracketBendCSMatrix = OAMainCSMatrix * OABracketBendCSMatrix

                'Set the Active position to the Coordinate System
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPos As Collection(Of Position)
                oPos = New Collection(Of Position)
                oPos.Add(New Position(0, 0, 0))
                oPos.Add(New Position(0, 0, -DimBracketThk.Value))
                oPos.Add(New Position(0, DimBracketMtGap.Value * 0.4, -(DimFMHeight.Value - DimHeight.Value)))
                oPos.Add(New Position(0, DimBracketMtGap.Value * 0.4, -(DimFMHeight.Value - DimHeight.Value) + DimBracketThk.Value))
                oPos.Add(New Position(0, 0, 0))

                Dim BracketBendGeom As Geometry3d = New Projection3d(New LineString3d(oPos), New Vector(1, 0, 0), DimBMGap1.Value * 1.6, True)

                'Send the geometry to the output
                BracketBendGeom.Transform(OABracketBendCSMatrix)
                SimplePhysical.Outputs("BracketBendB") = BracketBendGeom
            End If

            '-----------------------------------------------------------------------------
            'Bracket Plates
            If DimBracketThk.Value > 0 Then

                ' Upper plate B1 uses the same local placement as A1 and is mirrored only through
                ' OACSBody1.
                Translation = New Vector(-DimBracketMtGap.Value * 0.3, 0, 0)
                EulerAngles = New Vector(0, Math.PI / 2, 0)
                Dim OABracketPlateCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
                OABracketPlateCSMatrix = OACSBody1 * OABracketPlateCSMatrix
                OABracketPlateCSMatrix = OAMainCSMatrix * OABracketPlateCSMatrix

                'Set the Active position to the Coordinate System
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                '-----------------------------------------------------------------------------
                'Bracket Plate B-1 (Ground Bracket Plate)
                Dim oPos As Collection(Of Position)
                oPos = New Collection(Of Position)
                ' Same chamfered outline as A1. Keeping the two profiles identical is what keeps
                ' the sides matching.
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, 0))

                Dim PlateGeomB1 As Geometry3d = New Projection3d(New LineString3d(oPos), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'Send the geometry to the output
                PlateGeomB1.Transform(OABracketPlateCSMatrix)
                SimplePhysical.Outputs("BracketPlateB1") = PlateGeomB1
            End If

            ' Plate B2 uses the same thickness guard as B1, so a zero thickness drops all four
            ' plates at once.
            If DimBracketThk.Value > 0 Then
                '-----------------------------------------------------------------------------
                'Bracket Plate B-2 (Flush Mount Bracket Plate)
                Translation = New Vector(-DimBracketMtGap.Value * 0.7, 0, -(DimFMHeight.Value - DimHeight.Value) +
                                         DimBracketThk.Value)
                ' Same angles as A2 (Y quarter turn plus Z half turn); after the OACSBody1 half
                ' turn it reaches toward +X, that is, toward the centre from the −X side.
                EulerAngles = New Vector(0, Math.PI / 2, Math.PI)
                Dim OABracketPlateCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
                OABracketPlateCSMatrix = OACSBody1 * OABracketPlateCSMatrix
                OABracketPlateCSMatrix = OAMainCSMatrix * OABracketPlateCSMatrix

                'Set the Active position to the Coordinate System
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPos As Collection(Of Position)
                oPos = New Collection(Of Position)
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, 0))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.8, 0))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                oPos.Add(New Position(0, -DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.6, DimBracketMtGap.Value * 0.6))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, DimBracketMtGap.Value * 0.4))
                oPos.Add(New Position(0, DimBMGap1.Value * 0.8, 0))

                Dim PlateGeomB2 As Geometry3d = New Projection3d(New LineString3d(oPos), New Vector(1, 0, 0), DimBracketThk.Value, True)

                'Send the geometry to the output
                PlateGeomB2.Transform(OABracketPlateCSMatrix)
                SimplePhysical.Outputs("BracketPlateB2") = PlateGeomB2
            End If

            '-----------------------------------------------------------------------------

            'Plate B1 Nuts
            Translation = New Vector(-DimBracketMtGap.Value, DimBMGap1.Value / 2, -(DimFMHeight.Value - DimHeight.Value) +
                                     DimBracketThk.Value)
            ' Nuts B1 and B2 repeat the A nut placement inside OACSBody1, so they also stand 0.005
            ' tall on the flush plate and appear regardless of the plate guards.
            EulerAngles = New Vector(0, -Math.PI / 2, 0)
            OANutCSMatrix = GetTransformationMatrix(Translation, EulerAngles)
            OANutCSMatrix = OACSBody1 * OANutCSMatrix
            OANutCSMatrix = OAMainCSMatrix * OANutCSMatrix

            'Set the Active position to the Coordinate System
            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            oPosArray = New Collection(Of Position)
            oPosArray.Add(New Position(0, 0, -0.008))
            oPosArray.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            oPosArray.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            oPosArray.Add(New Position(0, 0, 0.008))
            oPosArray.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            oPosArray.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            oPosArray.Add(New Position(0, 0, -0.008))

            NutGeom = New Projection3d(New LineString3d(oPosArray), New Vector(1, 0, 0), 0.005, True)

            'Send the geometry to the output
            NutGeom.Transform(OANutCSMatrix)
            SimplePhysical.Outputs("NutB1") = NutGeom

            '-----------------------------------------
            'B-2 Nut
            Translation = New Vector(-DimBracketMtGap.Value, -DimBMGap1.Value / 2, -(DimFMHeight.Value - DimHeight.Value) +
                                     DimBracketThk.Value)
            EulerAngles = New Vector(0, -Math.PI / 2, 0)
            OANutCSMatrix = GetTransformationMatrix(Translation, EulerAngles)
            OANutCSMatrix = OACSBody1 * OANutCSMatrix
            OANutCSMatrix = OAMainCSMatrix * OANutCSMatrix

            'Set the Active position to the Coordinate System
            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            oPosArray = New Collection(Of Position)
            oPosArray.Add(New Position(0, 0, -0.008))
            oPosArray.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            oPosArray.Add(New Position(0, -Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            oPosArray.Add(New Position(0, 0, 0.008))
            oPosArray.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, 0.004))
            oPosArray.Add(New Position(0, Math.Sin(60 * Math.PI / 180) * 0.008, -0.004))
            oPosArray.Add(New Position(0, 0, -0.008))

            NutGeom = New Projection3d(New LineString3d(oPosArray), New Vector(1, 0, 0), 0.005, True)

            'Send the geometry to the output
            NutGeom.Transform(OANutCSMatrix)
            SimplePhysical.Outputs("NutB2") = NutGeom

            '-----------------------------------------------------------------------------

            ' coordinate system.

            Translation = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
            ' Body frame: zero rotation and a drop of −(DimHeight − DimCPHeight) − (DimFMHeight −
            ' DimHeight), which simplifies to −(DimFMHeight − DimCPHeight). With the defaults that
            ' is −0.028448 − 0.010922 = −0.03937. Every body part and port cone below is offset
            ' from it by −DimCPHeight plus a fraction of DimHeight.
            EulerAngles = New Vector(0, 0, 0)
            OACSCppBody = GetTransformationMatrix(Translation, EulerAngles)


            'LED
            If DimHeight.Value * 0.4 > 0 Then
                ' The offset −DimCPHeight + DimHeight (0.028448) puts the top face at −0.03937 +
                ' 0.028448 = −0.010922, level with the flush plate undersides. The Y quarter turn
                ' extrudes it down by 0.4 × DimHeight (0.0449072) to −0.0558292.
                Translation = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value)
                EulerAngles = New Vector(0, Math.PI / 2, 0)
                Dim OALineDriverCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
                OALineDriverCSMatrix = OACSCppBody * OALineDriverCSMatrix
                OALineDriverCSMatrix = OAMainCSMatrix * OALineDriverCSMatrix

                'Set the Active position to the Coordinate System
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPos As Collection(Of Position)
                oPos = New Collection(Of Position)
                ' Footprint of ±0.8 × DimBMGap1 in Y (±0.04064) and ±0.55 × DimBMGap2 in profile
                ' Z, which the Y quarter turn maps onto X (±0.2898775).
                oPos.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                oPos.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                oPos.Add(New Position(0, DimBMGap1.Value * 1.6 / 2, DimBMGap2.Value * 1.1 / 2, False))
                oPos.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, DimBMGap2.Value * 1.1 / 2, False))
                oPos.Add(New Position(0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))

                Dim LineDriverGeom As Geometry3d = New Projection3d(New LineString3d(oPos), New Vector(1, 0, 0),
                                                                     DimHeight.Value * 0.4, True)

                LineDriverGeom.Transform(OALineDriverCSMatrix)
                SimplePhysical.Outputs("LEDBody1") = LineDriverGeom
            End If
            '-----------------------------------------------------------------------------


            If DimHeight.Value * 0.3 > 0 Then
                'First Potting Body
                Translation = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value * 0.6)
                ' In general the stack meets without gaps. The LED body occupies −DimCPHeight + H
                ' down to −DimCPHeight + 0.6H, and this body starts at −DimCPHeight + 0.6H and
                ' extrudes down 0.3H. LEDCover1 then rises 0.1H from −DimCPHeight + 0.2H to close
                ' the stack at 0.3H. With the defaults this body spans −0.0558292 to −0.0895096.
                EulerAngles = New Vector(0, Math.PI / 2, 0)
                Dim OAPottingBodyCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
                OAPottingBodyCSMatrix = OACSCppBody * OAPottingBodyCSMatrix
                OAPottingBodyCSMatrix = OAMainCSMatrix * OAPottingBodyCSMatrix

                'Set the Active position to the Coordinate System
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPos As Collection(Of Position)
                oPos = New Collection(Of Position)
                ' Footprint of ±DimWidth/2 in Y (±0.08763) and ±0.565 × DimBMGap2 along X
                ' (±0.29778325), slightly longer than the LED body above it.
                oPos.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                oPos.Add(New Position(0, DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                oPos.Add(New Position(0, DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                oPos.Add(New Position(0, -DimWidth.Value / 2, DimBMGap2.Value * 1.13 / 2, False))
                oPos.Add(New Position(0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))

                Dim PottingBodyGeom As Geometry3d = New Projection3d(New LineString3d(oPos), New Vector(1, 0, 0),
                                                                 DimHeight.Value * 0.3, True)

                PottingBodyGeom.Transform(OAPottingBodyCSMatrix)
                SimplePhysical.Outputs("LEDBody2") = PottingBodyGeom
            End If


            '-----------------------------------------------------------------------------

            If DimHeight.Value * 0.1 > 0 Then
                ' The −π/2 Y angle makes this slab grow upward from −DimCPHeight + 0.2H by 0.1H
                ' (0.0112268), so its top meets the potting body's underside at −0.0895096. Its
                ' lower face at −0.1007364 is where the cap below attaches.
                Translation = New Vector(0, 0, -DimCPHeight.Value + DimHeight.Value * 0.2)
                EulerAngles = New Vector(0, -Math.PI / 2, 0)
                Dim OAStemCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
                OAStemCSMatrix = OACSCppBody * OAStemCSMatrix
                OAStemCSMatrix = OAMainCSMatrix * OAStemCSMatrix

                'Set the Active position to the Coordinate System
                oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

                Dim oPos As Collection(Of Position)
                oPos = New Collection(Of Position)
                ' The footprint is DimLEDWidth by DimLEDLength (0.150622 by 0.6096), centred on
                ' the body axis; the Y angle maps profile Z onto X.
                oPos.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                oPos.Add(New Position(0, DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                oPos.Add(New Position(0, DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                oPos.Add(New Position(0, -DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                oPos.Add(New Position(0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))

                Dim StemGeom As Geometry3d = New Projection3d(New LineString3d(oPos), New Vector(1, 0, 0),
                                                              DimHeight.Value * 0.1, True)

                StemGeom.Transform(OAStemCSMatrix)
                SimplePhysical.Outputs("LEDCover1") = StemGeom
            End If
            '-----------------------------------------------------------------------------

            Translation = New Vector(0, -DimHeight.Value * 0.1, -DimCPHeight.Value + DimHeight.Value * 0.2)
            ' The cap's profile rectangle has its revolution axis at local y = +0.1H. Shifting by
            ' −0.1H moves that axis onto y = 0, and the z offset −DimCPHeight + 0.2H puts it at
            ' the level of LEDCover1's lower face.
            EulerAngles = New Vector(0, Math.PI / 2, 0)

            Dim OAGenericCasingCapCSMatrix As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
            OAGenericCasingCapCSMatrix = OACSCppBody * OAGenericCasingCapCSMatrix
            OAGenericCasingCapCSMatrix = OAMainCSMatrix * OAGenericCasingCapCSMatrix

            'Set the Active position to the Coordinate System
            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            Dim oPositions As Collection(Of Position)
            oPositions = New Collection(Of Position)
            ' The rectangle is 0.2H across in Y and 0.8 × DimLEDLength long (0.48768). One long
            ' edge lies on the revolution axis, so a half turn sweeps a solid half cylinder of
            ' radius 0.2H (0.0224536) with no hole.
            oPositions.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
            oPositions.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, DimLEDLength.Value * 0.8 / 2))
            oPositions.Add(New Position(0, DimHeight.Value * 0.2 / 2, DimLEDLength.Value * 0.8 / 2))
            oPositions.Add(New Position(0, DimHeight.Value * 0.2 / 2, -(DimLEDLength.Value * 0.8) / 2))
            oPositions.Add(New Position(0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))


            Dim oCurve As LineString3d = New LineString3d(oPositions)

            ' Generic Casing Cover
            Dim oGeom As Geometry3d = New Revolution3d(oCurve, New Vector(0, 0, 1),
                                                       New Position(0, DimHeight.Value * 0.1, 0),
                                                       Math.PI, True)


            ' The Y quarter turn sends local Z to +X, so the half cylinder's axis runs along X at
            ' y = 0 and its flat face lies horizontal at the cover's lower face.
            oGeom.Transform(OAGenericCasingCapCSMatrix)

            'Output the lighting panel casing.
            SimplePhysical.Outputs("LEDCover2") = oGeom


            Dim oGeom3dPort1 As Geometry3d
            ' The Port1 cone's frame sits at +DimLength/2 (0.329438) in the body frame, the same
            ' point that EvaluateCablePort1 computes. The Z half turn reverses the cone's local X.
            Translation = New Vector(DimLength.Value / 2, 0,
                                     0)
            EulerAngles = New Vector(0, 0, Math.PI)

            Dim OACSPort1 As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
            OACSPort1 = OACSCppBody * OACSPort1
            OACSPort1 = OAMainCSMatrix * OACSPort1

            'Set the Active position to the Coordinate System
            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            ' The two cone sizes are 0.25 and 0.3 times DimBMGap1 (0.0127 and 0.01524). The length
            ' term (DimLength − 1.1 × DimBMGap2)/2 = (0.658876 − 0.579755)/2 = 0.0395605 is the
            ' distance from the LED body's end at x = 0.2898775 to the port at 0.329438.
            oGeom3dPort1 = oSymbolGeometryHelper.CreateEccentricCone(OccurrenceConnection, DimBMGap1.Value * 0.5 / 2,
                                                                   DimBMGap1.Value * 0.6 / 2,
                                                                   (DimLength.Value - DimBMGap2.Value * 1.1) / 2,
                                                                   0)
            oGeom3dPort1.Transform(OACSPort1)
            SimplePhysical.Outputs("Port1") = oGeom3dPort1

            '--------------------------------------------------
            Dim oGeom3dPort2 As Geometry3d
            ' The Port2 cone mirrors Port1 at −DimLength/2 with zero rotation, so both cones face
            ' the same way relative to their own ends.
            Translation = New Vector(-DimLength.Value / 2, 0,
                                     0)

            EulerAngles = New Vector(0, 0, 0)


            Dim OACSPort2 As Matrix4X4 = GetTransformationMatrix(Translation, EulerAngles)
            OACSPort2 = OACSCppBody * OACSPort2
            OACSPort2 = OAMainCSMatrix * OACSPort2

            'Set the Active position to the Coordinate System
            oSymbolGeometryHelper.SetActiveMatrix(New Matrix4X4)

            ' The same cone arguments as Port1 keep both ends identical; any change to one call
            ' should be copied to the other.
            oGeom3dPort2 = oSymbolGeometryHelper.CreateEccentricCone(OccurrenceConnection, DimBMGap1.Value * 0.5 / 2,
                                                                   DimBMGap1.Value * 0.6 / 2,
                                                                   (DimLength.Value - DimBMGap2.Value * 1.1) / 2,
                                                                   0)


            oGeom3dPort2.Transform(OACSPort2)

            SimplePhysical.Outputs("Port2") = oGeom3dPort2

            '-----------------------------------------------------------------------------


            '**************************************************************************
            '-----------------------------CAGED PHYSICAL ASPECT------------------------------
            '*****************************************************************************

            Translation = New Vector(0, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OAMainCSMatrix = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OACSFlush = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(-DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, Math.PI)
            OACSBody1 = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
            EulerAngles = New Vector(0, 0, 0)
            OACSCppBody = GetTransformationMatrix(Translation, EulerAngles)


            Translation = New Vector(0, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OAMainCSMatrix = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OACSFlush = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(-DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, Math.PI)
            OACSBody1 = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
            EulerAngles = New Vector(0, 0, 0)
            OACSCppBody = GetTransformationMatrix(Translation, EulerAngles)


            Translation = New Vector(0, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OAMainCSMatrix = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OACSFlush = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(-DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, Math.PI)
            OACSBody1 = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
            EulerAngles = New Vector(0, 0, 0)
            OACSCppBody = GetTransformationMatrix(Translation, EulerAngles)


            Translation = New Vector(0, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OAMainCSMatrix = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OACSFlush = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(-DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, Math.PI)
            OACSBody1 = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
            EulerAngles = New Vector(0, 0, 0)
            OACSCppBody = GetTransformationMatrix(Translation, EulerAngles)


            Translation = New Vector(0, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OAMainCSMatrix = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, 0)
            OACSFlush = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(-DimFMGap.Value / 2, 0, 0)
            EulerAngles = New Vector(0, 0, Math.PI)
            OACSBody1 = GetTransformationMatrix(Translation, EulerAngles)

            Translation = New Vector(0, 0, -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
            EulerAngles = New Vector(0, 0, 0)
            OACSCppBody = GetTransformationMatrix(Translation, EulerAngles)

        Catch ex As Exception
            ' The bare Throw rethrows the caught exception unchanged, keeping its original stack
            ' trace for the caller.
            Throw
        End Try
    End Sub
#End Region

#Region " EvaluateAssembly / Inputs Validation "

    ''' <summary> Evaluate assembly to add, delete or update parts and aspects </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' CType throws InvalidCastException if the occurrence is not an Equipment. It must run
            ' before any cable port method, because they all read _equipment.
            _equipment = CType(Occurrence, Equipment)

            ' Each output follows one pattern. Nothing happens after the user deletes it; it is
            ' created when absent, and re-placed only while IsBehaviorControlledByUser is false.
            ' CanDeleteIndependently then mirrors user control, so only a user-controlled output
            ' can be deleted on its own.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' The three cable ports use the same pattern as the datum, each with its own Create
            ' and Evaluate pair, and they are handled in order 1, 2, 3.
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

            If Not CablePort3.HasBeenDeletedByUser Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                ElseIf Not IsBehaviorControlledByUser(CablePort3.Output) Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If

            'Must call this and pass the equipment object, this will trigger calculation of properties defined by rules
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region " Create and Evaluate Cable Port 1..3 "

    Private Function CreateCablePort1() As BusinessObject
        ' The port is built with the part's part number, port index 1 and the equipment as owner;
        ' ports 2 and 3 differ only in that index.
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim businessObject As BusinessObject = cablePort

        ' Creation finishes by calling the same Evaluate method used for later updates, so a new
        ' port and a re-evaluated one get identical placement.
        EvaluateCablePort1(businessObject)

        Return businessObject
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        ' The placement type is reapplied on every evaluation, not only at creation, so each
        ' re-evaluation sets it again.
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' The offset (DimLength/2, 0, −(DimHeight − DimCPHeight) − (DimFMHeight − DimHeight)) is
        ' (0.329438, 0, −0.03937) with the defaults. It repeats the body frame drop plus the Port1
        ' cone's X offset, so the port lands on that cone.
        Dim translation As New Vector(DimLength.Value / 2,
                                      0,
                                      -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
        Dim angles As New Vector(0, 0, 0)

        ' The CType is needed because GetTransformationMatrix returns Object. Premultiplying by
        ' the equipment's matrix carries the local frame into model space. Its Origin becomes the
        ' port location, and its XAxis, +X here since the angles are zero, becomes the port
        ' normal.
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, angles), Matrix4X4)
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis
    End Sub

    Private Function CreateCablePort2() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output

        Dim businessObject As BusinessObject = cablePort

        EvaluateCablePort2(businessObject)

        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        Dim translation As New Vector(-DimLength.Value / 2,
                                      0,
                                      -(DimHeight.Value - DimCPHeight.Value) - (DimFMHeight.Value - DimHeight.Value))
        ' The Z half turn flips the normal to −X, so ports 1 and 2 at opposite ends of the body
        ' face away from each other.
        Dim angles As New Vector(0, 0, Math.PI)

        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, angles), Matrix4X4)
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis
    End Sub

    Private Function CreateCablePort3() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort3.Output

        Dim businessObject As BusinessObject = cablePort

        EvaluateCablePort3(businessObject)

        Return businessObject
    End Function

    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType)

        ' Port 3 sits on the body axis at z = −(DimFMHeight − DimHeight), which is −0.010922 with
        ' the defaults, the top face of the LED body.
        Dim translation As New Vector(0,
                                      0,
                                      -(DimFMHeight.Value - DimHeight.Value))
        ' A −π/2 Y angle turns local X to +Z (see GetTransformationMatrix), so port 3's normal
        ' points up along the equipment's local Z.
        Dim angles As New Vector(0, -Math.PI / 2, 0)

        Dim portMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, angles), Matrix4X4)
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis
    End Sub
#End Region

#Region " Create and Evaluate Datum Point "

    ''' <summary>
    ''' The datum shape is created at the local origin and then passed through EvaluateDatumPoint1,
    ''' so creation and update use the same positioning.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim location As New Position(0, 0, 0)
        Dim genericShape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), location, False)
        Dim businessObject As BusinessObject = genericShape

        EvaluateDatumPoint1(businessObject)

        Return businessObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim genericShape As GenericShape = CType(businessObject, GenericShape)

        Dim position As New Position(0, 0, 0)

        ' Every evaluation puts the datum back at the parent's origin, unless the user has taken
        ' control of it and EvaluateAssembly skips this call.
        SetChildPositonRelativeToParent(genericShape, position)
    End Sub

#End Region

#Region " ArcTangent function "

    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub


#End Region

End Class
