' Builds a parametric equipment symbol whose solids and ports are all sized from thirteen length
' inputs. ConstructOutputs creates boxes, cylinders and one trapezoidal prism and stores each
' under a fixed key in the physical aspect. Each solid is built at the origin and then moved by a
' matrix from GetTransformationMatrix, which turns a translation and three Euler angles into a 4x4
' transform. EvaluateAssembly first caches the occurrence as equipment, then creates or refreshes
' a datum shape and a cable port. The cable port's position is derived from the same inputs and
' composed with the equipment's own matrix.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
<Ingr.SP3D.Common.Middle.CacheOption(Ingr.SP3D.Common.Middle.CacheOptionType.Cached),Ingr.SP3D.Common.Middle.Services.SymbolVersion("1.0.0.0"),Ingr.SP3D.Common.Middle.VariableOutputs()>  _
Public Class EFDMSDeadEndSingleG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG
    ''' <summary>
    ''' Set at the start of EvaluateAssembly and read by CreateCablePort1 and EvaluateCablePort1 for
    ''' the part number and placement matrix; it holds Nothing until EvaluateAssembly has run.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment
    ''' <summary>
    ''' Input indices run from 1 for the catalog part through 14, and the double inputs below carry
    ''' their defaults as the last attribute argument.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputCatalogPart(1)>  _
    Public InputCatalogPart As Ingr.SP3D.Common.Middle.InputCatalogPart
    ''' <summary>
    ''' Only half of this value is used, as a cylinder radius: the default gives 0.004365625 for
    ''' both bolt cylinders.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(2,"DimBoltDia","Bolt Diameter",0.00873125)>  _
    Public DimBoltDia As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(3,"DimBoltH","Bolt Horizontal Distance",0.0333375)>  _
    Public DimBoltH As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(4,"DimBoltV","Bolt Vertical Distance",0.149225)>  _
    Public DimBoltV As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(5,"DimHubD","Hub Diameter",0.01905)>  _
    Public DimHubD As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(6,"DimHubDist","Hub Distance",0.022225)>  _
    Public DimHubDist As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(7,"DimHubH","Hub Height",0.0206375)>  _
    Public DimHubH As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(8,"DimLen","Enclosure Length",0.12938125)>  _
    Public DimLen As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(9,"DimMThk","Mount Thickness",0.01190625)>  _
    Public DimMThk As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(10,"DimSThk","Surface Cover Thickness",0.0460375)>  _
    Public DimSThk As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(11,"DimSW","Surface Cover Width",0.0889)>  _
    Public DimSW As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' Together with DimInDep this fixes where the inner box starts: with the defaults, 0.0777875 −
    ''' 0.0682625 = 0.009525 along −X. It is also the base offset for the surface-cover solids.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(12,"DimDep","Enclosure Depth",0.0777875)>  _
    Public DimDep As Ingr.SP3D.Common.Middle.InputDouble
    <Ingr.SP3D.Common.Middle.InputDouble(13,"DimWid","Enclosure Width",0.0889)>  _
    Public DimWid As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' Gates BodyBox1: when it is zero or negative that box is not created. When positive it is the
    ''' extrusion length of that box.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(14,"DimInDep","Enclosure Inside Depth",0.0682625)>  _
    Public DimInDep As Ingr.SP3D.Common.Middle.InputDouble
    ''' <summary>
    ''' This output and CablePort1 are filled by EvaluateAssembly, not by ConstructOutputs.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.Services.AssemblyOutput(1,"DatumPoint1"),Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagement("IJUADATUMSHAPE",CType(0,Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))>  _
    Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    <Ingr.SP3D.Common.Middle.Services.AssemblyOutput(2,"CablePort1"),Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagement("IJNOZZLEORIENTATION",CType(2,Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))>  _
    Public CablePort1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    ''' <summary>
    ''' Every solid from ConstructOutputs goes into this aspect's Outputs under a string key such as
    ''' "BodyBox1".
    ''' </summary>
    <Ingr.SP3D.Common.Middle.Aspect("Physical","Physical Aspect",AspectID.SimplePhysical)>  _
    Public SimplePhysical As Ingr.SP3D.Common.Middle.AspectDefinition
    Public Sub New()
        
        MyBase.New()
    End Sub
    
    ''' <summary>
    ''' Has no As clause, so it returns Object and every caller casts the result with CType. The Y
    ''' angle is used as phi, Z as theta and X as psi. These half-angles form a quaternion, and the
    ''' quaternion is expanded into the rotation part of the matrix.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        Dim sinPhiBy2 As Double = System.Math.Sin((eulerAngles.Y / 2.0))
        Dim cosPhiBy2 As Double = System.Math.Cos((eulerAngles.Y / 2.0))
        Dim sinThetaBy2 As Double = System.Math.Sin((eulerAngles.Z / 2.0))
        Dim cosThetaBy2 As Double = System.Math.Cos((eulerAngles.Z / 2.0))
        Dim sinPsiBy2 As Double = System.Math.Sin((eulerAngles.X / 2.0))
        Dim cosPsiBy2 As Double = System.Math.Cos((eulerAngles.X / 2.0))
        ' These two products occur in both x and w, so they are computed once.
        Dim cosPhiBy2_cosThetaBy2 As Double = (cosPhiBy2 * cosThetaBy2)
        Dim sinThetaBy2_sinPhiBy2 As Double = (sinThetaBy2 * sinPhiBy2)
        ' Example for angles (0, π, 0): sinPhiBy2 = 1 and cosPhiBy2 ≈ 0 with the other sines 0,
        ' giving x = 0, y = 1, z = 0, w = 0, which is a half turn about Y.
        Dim x As Double = ((sinPsiBy2 * cosPhiBy2_cosThetaBy2) - (cosPsiBy2 * sinThetaBy2_sinPhiBy2))
        Dim y As Double = ((cosPsiBy2 * sinPhiBy2 * cosThetaBy2) + (sinPsiBy2 * cosPhiBy2 * sinThetaBy2))
        Dim z As Double = ((cosPsiBy2 * cosPhiBy2 * sinThetaBy2) - (sinPsiBy2 * sinPhiBy2 * cosThetaBy2))
        Dim w As Double = ((cosPsiBy2 * cosPhiBy2_cosThetaBy2) + (sinPsiBy2 * sinThetaBy2_sinPhiBy2))
        Dim m As New Ingr.SP3D.Common.Middle.Matrix4X4
        ' Indices 0–10 (skipping 3 and 7) hold the standard unit-quaternion rotation. For the half
        ' turn about Y they give −1, 1 and −1 on the diagonal and 0 elsewhere. For a quarter turn
        ' (0, π/2, 0) index 2 becomes −1 and index 8 becomes +1, while index 5 stays 1, so the Y
        ' axis is preserved.
        m.SetIndexValue(0, w * w + x * x - y * y - z * z)
        m.SetIndexValue(1, 2.0 * x * y + 2.0 * w * z)
        m.SetIndexValue(2, 2.0 * x * z - 2.0 * w * y)
        m.SetIndexValue(3, 0.0)

        m.SetIndexValue(4, 2.0 * x * y - 2.0 * w * z)
        m.SetIndexValue(5, w * w - x * x + y * y - z * z)
        m.SetIndexValue(6, 2.0 * y * z + 2.0 * w * x)
        m.SetIndexValue(7, 0.0)

        m.SetIndexValue(8, 2.0 * x * z + 2.0 * w * y)
        m.SetIndexValue(9, 2.0 * y * z - 2.0 * w * x)
        m.SetIndexValue(10, w * w - x * x - y * y + z * z)
        m.SetIndexValue(11, 0.0)

        ' The translation occupies indices 12–14 with 1 at index 15, and indices 3, 7 and 11 are
        ' zero, so the result is an affine transform with no projective part.
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)
        m.SetIndexValue(15, 1.0)
        Return m
    End Function
    
    ''' <summary>
    ''' Each block sets a translation and angles, builds the matrix, creates a primitive at the
    ''' origin and transforms it into place. Most blocks are skipped when their size is not
    ''' positive, so the set of stored outputs varies with the inputs.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' Get the helper object
            Dim objHelper As SymbolGeometryHelper
            objHelper = New SymbolGeometryHelper
            Dim geom3d As Geometry3d
            Dim sizeCondition As Boolean
            Dim points As Collection(Of Position)
            Dim translation As Vector
            Dim eulerAngles As Vector
            Dim translationMatrix As Matrix4X4
            Dim instanceMatrix As Matrix4X4 = New Matrix4X4
            Dim offsetMatrix As Matrix4X4 = New Matrix4X4
            
            ' The trailing AndAlso True does not change the result; only the comparison with zero
            ' decides whether BodyBox1 is made.
            sizeCondition = ((Me.DimInDep.Value > 0) AndAlso True)
            If (sizeCondition = True) Then
                translation = New Vector(-(Me.DimDep.Value - Me.DimInDep.Value), 0, 0)
                eulerAngles = New Vector(0, System.Math.PI, 0)
                translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
                instanceMatrix = translationMatrix
                objHelper.SetActiveMatrix(New Matrix4X4)
                'Below code creates points for the deepest cross section
                points = New Collection(Of Position) From {New Position(0,-(Me.DimWid.Value / 2),-(Me.DimLen.Value / 2),False),New Position(0,(Me.DimWid.Value / 2),-(Me.DimLen.Value / 2),False),New Position(0,(Me.DimWid.Value / 2),(Me.DimLen.Value / 2),False),New Position(0,-(Me.DimWid.Value / 2),(Me.DimLen.Value / 2),False),New Position(0,-(Me.DimWid.Value / 2),-(Me.DimLen.Value / 2),False)}
                ' The profile is a DimWid by DimLen rectangle in the plane x = 0, closed by
                ' repeating its first point, and it is extruded along +X by DimInDep before the
                ' half-turn placement.
                geom3d = New Projection3d(New LineString3d(points),New Vector(1,0,0),Me.DimInDep.Value,True)
                geom3d.Transform(instanceMatrix)
                Me.SimplePhysical.Outputs("BodyBox1") = geom3d
            End If
            sizeCondition = ((Me.DimLen.Value + Me.DimHubH.Value > 0) AndAlso True)
            If (sizeCondition = True) Then
                ' The hub sits at X = −DimHubDist and starts at Z = DimLen/2. The quarter turn
                ' about Y is the same rotation the cable port uses at the far end.
                translation = New Vector(-Me.DimHubDist.Value, 0, (Me.DimLen.Value / 2))
                eulerAngles = New Vector(0, (System.Math.PI / 2), 0)
                translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
                instanceMatrix = translationMatrix
                objHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius is 1.25·DimHubD/2, which is 0.01190625 with the defaults. The length
                ' is DimLen + DimHubH = 0.15001875, which is why the guard tests that sum.
                geom3d = objHelper.CreateCylinder(Me.OccurrenceConnection,((Me.DimHubD.Value * 1.25) / 2),(Me.DimLen.Value + Me.DimHubH.Value))
                geom3d.Transform(instanceMatrix)
                Me.SimplePhysical.Outputs("HubCylinder1") = geom3d
            End If
            ' Zero angles give the quaternion (0, 0, 0, 1) and zero translation gives the
            ' identity, so offsetMatrix * translationMatrix below equals translationMatrix.
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            sizeCondition = ((Me.DimMThk.Value > 0) AndAlso True)
            If (sizeCondition = True) Then
                ' Bolt1 and Bolt2 are point-symmetric about the origin: (0, +DimBoltH,
                ' +DimBoltV/2) and (0, −DimBoltH, −DimBoltV/2), each a DimMThk-long cylinder given
                ' the same half turn.
                translation = New Vector(0, Me.DimBoltH.Value, (Me.DimBoltV.Value / 2))
                eulerAngles = New Vector(0, System.Math.PI, 0)
                translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
                instanceMatrix = offsetMatrix * translationMatrix
                objHelper.SetActiveMatrix(New Matrix4X4)
                geom3d = objHelper.CreateCylinder(Me.OccurrenceConnection,(Me.DimBoltDia.Value / 2),Me.DimMThk.Value)
                geom3d.Transform(instanceMatrix)
                Me.SimplePhysical.Outputs("Bolt1") = geom3d
            End If
            sizeCondition = ((Me.DimMThk.Value > 0) AndAlso True)
            If (sizeCondition = True) Then
                translation = New Vector(0, (-Me.DimBoltH.Value), (-Me.DimBoltV.Value / 2))
                eulerAngles = New Vector(0, System.Math.PI, 0)
                translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
                instanceMatrix = offsetMatrix * translationMatrix
                objHelper.SetActiveMatrix(New Matrix4X4)
                geom3d = objHelper.CreateCylinder(Me.OccurrenceConnection,(Me.DimBoltDia.Value / 2),Me.DimMThk.Value)
                geom3d.Transform(instanceMatrix)
                Me.SimplePhysical.Outputs("Bolt2") = geom3d
            End If
            ' Multiplying by 1.5 does not change the sign, so this is the same as testing DimHubH
            ' > 0; the product is also the extrusion length, 0.03095625 with the defaults.
            sizeCondition = ((Me.DimHubH.Value * 1.5 > 0) AndAlso True)
            If (sizeCondition = True) Then
                ' The profile is DimSW/4 wide and centred at DimWid/2 − DimSW/8, so its outer edge
                ' lies exactly at DimWid/2. The quarter turn about Y keeps Y unchanged. With the
                ' defaults it spans Y from 0.022225 to 0.04445.
                translation = New Vector(-(Me.DimMThk.Value / 2), ((Me.DimWid.Value / 2) - (Me.DimSW.Value / 8)), ((Me.DimLen.Value / 2) + Me.DimHubH.Value))
                eulerAngles = New Vector(0, (System.Math.PI / 2), 0)
                translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
                instanceMatrix = offsetMatrix * translationMatrix
                objHelper.SetActiveMatrix(New Matrix4X4)
                'Below code creates points for the deepest cross section
                points = New Collection(Of Position) From {New Position(0,-((Me.DimSW.Value / 4) / 2),-(Me.DimMThk.Value / 2),False),New Position(0,((Me.DimSW.Value / 4) / 2),-(Me.DimMThk.Value / 2),False),New Position(0,((Me.DimSW.Value / 4) / 2),(Me.DimMThk.Value / 2),False),New Position(0,-((Me.DimSW.Value / 4) / 2),(Me.DimMThk.Value / 2),False),New Position(0,-((Me.DimSW.Value / 4) / 2),-(Me.DimMThk.Value / 2),False)}
                geom3d = New Projection3d(New LineString3d(points),New Vector(1,0,0),(Me.DimHubH.Value * 1.5),True)
                geom3d.Transform(instanceMatrix)
                Me.SimplePhysical.Outputs("MountBox1") = geom3d
            End If
            sizeCondition = ((Me.DimHubH.Value * 1.5 > 0) AndAlso True)
            If (sizeCondition = True) Then
                ' The centre is −(DimSW − 1.5·DimHubD)/4 and the half-width is (DimSW +
                ' 1.5·DimHubD)/4, so the edges fall at exactly −DimSW/2 and +0.75·DimHubD. With
                ' the defaults that is −0.04445 to 0.0142875.
                translation = New Vector(-(Me.DimMThk.Value / 2), (((Me.DimSW.Value - (Me.DimHubD.Value * 1.5)) / 2) / -2), ((Me.DimLen.Value / -2) - Me.DimHubH.Value))
                ' The opposite quarter turn to MountBox1 matches this box's mirrored Z position at
                ' −(DimLen/2 + DimHubH).
                eulerAngles = New Vector(0, -(System.Math.PI / 2), 0)
                translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
                instanceMatrix = offsetMatrix * translationMatrix
                objHelper.SetActiveMatrix(New Matrix4X4)
                'Below code creates points for the deepest cross section
                points = New Collection(Of Position) From {New Position(0,-(((Me.DimSW.Value + (Me.DimHubD.Value * 1.5)) / 2) / 2),-(Me.DimMThk.Value / 2),False),New Position(0,(((Me.DimSW.Value + (Me.DimHubD.Value * 1.5)) / 2) / 2),-(Me.DimMThk.Value / 2),False),New Position(0,(((Me.DimSW.Value + (Me.DimHubD.Value * 1.5)) / 2) / 2),(Me.DimMThk.Value / 2),False),New Position(0,-(((Me.DimSW.Value + (Me.DimHubD.Value * 1.5)) / 2) / 2),(Me.DimMThk.Value / 2),False),New Position(0,-(((Me.DimSW.Value + (Me.DimHubD.Value * 1.5)) / 2) / 2),-(Me.DimMThk.Value / 2),False)}
                geom3d = New Projection3d(New LineString3d(points),New Vector(1,0,0),(Me.DimHubH.Value * 1.5),True)
                geom3d.Transform(instanceMatrix)
                Me.SimplePhysical.Outputs("MountBox2") = geom3d
            End If
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            ' This plate is the full DimSW by DimLen outline, a quarter of DimSThk thick, and it
            ' starts at depth DimDep.
            sizeCondition = ((Me.DimSThk.Value * 0.25 > 0) AndAlso True)
            If (sizeCondition = True) Then
                translation = New Vector(-Me.DimDep.Value, 0, 0)
                eulerAngles = New Vector(0, System.Math.PI, 0)
                translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
                instanceMatrix = offsetMatrix * translationMatrix
                objHelper.SetActiveMatrix(New Matrix4X4)
                'Below code creates points for the deepest cross section
                points = New Collection(Of Position) From {New Position(0,-(Me.DimSW.Value / 2),-(Me.DimLen.Value / 2),False),New Position(0,(Me.DimSW.Value / 2),-(Me.DimLen.Value / 2),False),New Position(0,(Me.DimSW.Value / 2),(Me.DimLen.Value / 2),False),New Position(0,-(Me.DimSW.Value / 2),(Me.DimLen.Value / 2),False),New Position(0,-(Me.DimSW.Value / 2),-(Me.DimLen.Value / 2),False)}
                geom3d = New Projection3d(New LineString3d(points),New Vector(1,0,0),(Me.DimSThk.Value * 0.25),True)
                geom3d.Transform(instanceMatrix)
                Me.SimplePhysical.Outputs("SurfaceCoverBox1") = geom3d
            End If
            sizeCondition = ((Me.DimSThk.Value * 0.1 > 0) AndAlso True)
            If (sizeCondition = True) Then
                ' An offset of 0.9·DimSThk plus a thickness of 0.1·DimSThk makes this small
                ' plate's far face reach DimDep + DimSThk. With the defaults that is 0.1238125.
                translation = New Vector(-(Me.DimDep.Value + (Me.DimSThk.Value * 0.9)), 0, 0)
                eulerAngles = New Vector(0, System.Math.PI, 0)
                translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
                instanceMatrix = offsetMatrix * translationMatrix
                objHelper.SetActiveMatrix(New Matrix4X4)
                'Below code creates points for the deepest cross section
                points = New Collection(Of Position) From {New Position(0,-((Me.DimSW.Value * 0.6) / 2),-((Me.DimLen.Value * 0.1) / 2),False),New Position(0,((Me.DimSW.Value * 0.6) / 2),-((Me.DimLen.Value * 0.1) / 2),False),New Position(0,((Me.DimSW.Value * 0.6) / 2),(Me.DimLen.Value * 0.1 / 2),False),New Position(0,-((Me.DimSW.Value * 0.6) / 2),(Me.DimLen.Value * 0.1 / 2),False),New Position(0,-((Me.DimSW.Value * 0.6) / 2),-((Me.DimLen.Value * 0.1) / 2),False)}
                geom3d = New Projection3d(New LineString3d(points),New Vector(1,0,0),(Me.DimSThk.Value * 0.1),True)
                geom3d.Transform(instanceMatrix)
                Me.SimplePhysical.Outputs("SurfaceCoverBox2") = geom3d
            End If
            sizeCondition = True
            ' The prism is built whatever the inputs. It starts 0.25·DimSThk past DimDep, where
            ' SurfaceCoverBox1 ends, and its 0.65·DimSThk height ends at 0.9·DimSThk, where
            ' SurfaceCoverBox2 begins.
            translation = New Vector(-(Me.DimDep.Value + (Me.DimSThk.Value * 0.25)), 0, 0)
            eulerAngles = New Vector(0, System.Math.PI, 0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            instanceMatrix = offsetMatrix * translationMatrix
            objHelper.SetActiveMatrix(New Matrix4X4)
            geom3d = objHelper.CreateTrapezoid(Me.OccurrenceConnection,(Me.DimSW.Value * 0.7),(Me.DimLen.Value * 0.7),(Me.DimSW.Value * 0.7),(Me.DimLen.Value * 0.4),(Me.DimSThk.Value * 0.65),True)
            ' The literal matrix has a single 1 in each row and column apart from the last, so it
            ' only permutes the X, Y and Z axes. This reorients the trapezoid before it is
            ' combined with the placement.
            geom3d.Transform(instanceMatrix * New Matrix4X4(New System.Double() {0,1,0,0,0,0,1,0,1,0,0,0,0,0,0,1},True))
            Me.SimplePhysical.Outputs("SurfaceCoverPrism1") = geom3d
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
            translation = New Vector(0,0,0)
            eulerAngles = New Vector(0,0,0)
            translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
            offsetMatrix = translationMatrix
        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace, so
            ' failures reach the caller unchanged.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Each port-like output follows the same three-way rule. It is left alone if the user deleted
    ''' it, created if absent, and re-evaluated only while the user has not taken control of its
    ''' behaviour.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Get the base equipment using this Equipment Assembly
            ' If this symbol is used to create an assembly of its own, then the EquipmentAssembly need to be casted to Equipment
             _equipment = CType(Occurrence, Equipment)
            If Not Me.DatumPoint1.HasBeenDeletedByUser Then
                If Me.DatumPoint1.Output Is Nothing Then
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(Me.DatumPoint1.Output) Then
                    EvaluateDatumPoint1(Me.DatumPoint1.Output)
                End If
                ' Independent deletion is allowed exactly when the user controls the output, so an
                ' output still driven by this symbol cannot be deleted on its own.
                Me.DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If
            If Not Me.CablePort1.HasBeenDeletedByUser Then
                If Me.CablePort1.Output Is Nothing Then
                    Me.CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(Me.CablePort1.Output) Then
                    EvaluateCablePort1(Me.CablePort1.Output)
                End If
                Me.CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If
            ' This runs after both outputs are settled and passes the occurrence to the
            ' ICustomWeightCG implementation in the region below.
            EvaluateWeightCG(Occurrence)
            
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Function CreateCablePort1() As BusinessObject
        Dim port As CablePort
        ' The port takes the equipment part's number and port index 1.
        port = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        CType(port, GenericPort).PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim returnBO As BusinessObject = port
        ' The new port is positioned here before it is returned, so a freshly created port and a
        ' refreshed one get the same placement.
        EvaluateCablePort1(returnBO)
        Return returnBO
        
    End Function
    ' EvaluateCablePort1 evaluates the Cable port's placement on the equipment.
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort
        port = CType(businessObject, CablePort)
        ' The placement type is reset on every evaluation, not only at creation.
        CType(port, GenericPort).PortConstraint.PortPlacementType = PortPlacementType.OnAnyLocation
        Dim translation As Vector
        Dim eulerAngles As Vector
        Dim translationMatrix As Matrix4X4
        Dim portMatrix As Matrix4X4
        ' The Z offset is −(DimLen + 2·DimHubH)/2 = −(DimLen/2 + DimHubH). With the defaults the
        ' local point is (−0.022225, 0, −0.085328125), on the hub axis and level with MountBox2.
        translation = New Vector(-Me.DimHubDist.Value, 0, ((-Me.DimLen.Value - (2 * Me.DimHubH.Value)) / 2))
        eulerAngles = New Vector(0, (System.Math.PI / 2), 0)
        translationMatrix = CType(GetTransformationMatrix(translation, eulerAngles),Matrix4X4)
        ' Composing with the equipment's matrix gives the port a global placement that follows the
        ' equipment when it is moved or rotated.
        portMatrix = _equipment.Matrix * translationMatrix
        ' The location is the composed matrix's origin and the normal is its X axis. After the
        ' quarter turn about Y, that axis is the one the port faces along.
        CType(port, DistributionPort).Location = portMatrix.Origin
        CType(port, DistributionPort).NormalVector = portMatrix.XAxis
    End Sub
 
    ' CreateDatumPoint1 calls the CreateDatumShape method to create the DatumPoint1 GenericShape.
    Private Function CreateDatumPoint1() As BusinessObject
        Dim datumPoint1Position As Position
        ' The datum is fixed at the local origin. It uses the Center aspect and no axis direction.
        datumPoint1Position = New Position(0, 0, 0)
        
        Dim datumPoint1 as Ingr.SP3D.Equipment.Middle.GenericShape = CreateDatumShape("DatumPoint1", AspectID.Center, AxisDirection.None, datumPoint1Position, False)
            
        Dim returnBO As BusinessObject = datumPoint1
        EvaluateDatumPoint1(returnBO)
        Return returnBO
    End Function
    ' EvaluateDatumPoint1 evaluates the GenericShape's placement on the equipment.
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPoint1 as Ingr.SP3D.Equipment.Middle.GenericShape = CType(businessObject, Ingr.SP3D.Equipment.Middle.GenericShape)
        Dim datumPoint1Position As Position
        ' The same origin is re-applied on every refresh, so the shape returns to the local origin
        ' relative to the equipment each time it is evaluated.
        datumPoint1Position = New Position(0, 0, 0)
        
        'Set the shape position
        SetChildPositonRelativeToParent(datumPoint1, datumPoint1Position)
    End Sub

    #Region "Custom Weight-Center of Gravity"
    ''' <summary>
    ''' Holds a flat copy of a pipe port definition with enumerations widened to Int64 and the NPD
    ''' split into a size and a unit string.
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

    Public Sub New(ByVal pipePortDef As PipePortDef)
    	Me.EndPractice = pipePortDef.EndPractice
    	Me.EndPreparation = pipePortDef.EndPreparation
    	Me.EndStandard = pipePortDef.EndStandard
    	Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
    	Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
    	Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
    	Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
        ' FlangeProjection and SeatingDepth take the combined definition fields only when
        ' TerminationClass equals 5; for any other class both are forced to 0. The combined fields
        ' themselves are always copied unchanged.
        If pipePortDef.TerminationClass = 5 Then
    	    Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
            Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
        Else
            Me.FlangeProjection = 0
            Me.SeatingDepth = 0
        End If
    	' Each CType to Int64 stores the enumeration or integer value numerically, so later
    	' comparisons work on plain numbers.
    	Me.FlowDirection = CType(pipePortDef.flowdirection,Int64)
    	Me.ID = pipePortDef.Id
    	Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
    	Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
    	' The size and its units are kept as two separate fields; the size alone has no meaning
    	' without NPDUnitType.
    	Me.NPD = pipePortDef.NPD.Size
    	Me.NPDUnitType = pipePortDef.NPD.Units
    	Me.PipingInsideDiameter = pipePortDef.PipingInsideDiameter
    	Me.PipingOutsideDiameter = pipePortDef.PipingOutsideDiameter
    	Me.PipingPointBasis = CType(pipePortDef.PipingPointBasis,Int64)
    	Me.PortIndex = CType(pipePortDef.PortIndex,Int64)
    	Me.PressureRating = CType(pipePortDef.PressureRating,Int64)
    	Me.RaisedFaceOrSocketDiameter = pipePortDef.RaisedFaceOrSocketDiameter
    	Me.RatingPractice = CType(pipePortDef.RatingPractice,Int64)
    	Me.ReinforcedWallThickness = pipePortDef.ReinforcedWallThickness
    	Me.SchedulePractice = CType(pipePortDef.SchedulePractice,Int64)
    	Me.ScheduleThickness = CType(pipePortDef.ScheduleThickness,Int64)
    	Me.SeatingOrGrooveOrSocketDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
    	Me.TerminationClass = CType(pipePortDef.TerminationClass,Int64)
    	Me.TerminationSubClass = CType(pipePortDef.TerminationSubClass,Int64)
    	Me.WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback
    End Sub
End Class

    ''' <summary>
    ''' Returns Math.Atan of the argument, an angle in radians strictly between −π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double

        Return Math.Atan(d)

    End Function

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub
#End Region

End Class
