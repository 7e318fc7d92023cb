' Builds a parametric wall-mounted light fixture symbol in which a catalog part and dimension
' inputs drive the physical solids, a datum point and three cable ports. ConstructOutputs builds
' an arm that runs along +X from the origin and a stack of head parts moved out by DimHToWall. It
' stores each solid in SimplePhysical.Outputs under a fixed name and skips some of them when a
' derived size is not positive. EvaluateAssembly stores the occurrence in _equipment, then creates
' or refreshes the datum point and each cable port unless the user deleted it or took control of
' it. Every placement in both methods goes through GetTransformationMatrix, which turns a
' translation and three rotation angles into a Matrix4X4.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services

<VariableOutputs> _
<CacheOption(CacheOptionType.Transient)> _
<SymbolVersion("1.0.0.0")> _
Public Class VMVLWallL
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG
#Region "Variables"

    ''' <summary>
    ''' Holds Me.Occurrence as an Equipment. It is assigned at the start of EvaluateAssembly and
    ''' read by the cable port create and evaluate methods for the part number and placement matrix,
    ''' so those methods only work after that assignment.
    ''' </summary>
    Private _equipment As Equipment
#End Region

#Region "Input Properties"
    ''' <summary>
    ''' The catalog part takes input index 1, so the dimension inputs below are numbered 2 to 10 in
    ''' declaration order. Each InputDouble carries its default value as its last attribute
    ''' argument.
    ''' </summary>
    <InputCatalogPartAttribute(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' DimArmDep is the total depth of the arm. The upper Arm box takes DimHatDep and ArmLower
    ''' takes the rest, 0.117602 - 0.07112 = 0.046482 with the defaults.
    ''' </summary>
    <InputDouble(2, "DimArmDep", "Arm Depth", 0.117602)> _
    Public DimArmDep As InputDouble

    ''' <summary>
    ''' DimArmWid is the Y width of both arm boxes. Plus or minus DimArmWid / 2 gives the side faces
    ''' where CablePort2 and CablePort3 sit.
    ''' </summary>
    <InputDouble(3, "DimArmWid", "Arm Width", 0.118618)> _
    Public DimArmWid As InputDouble

    ''' <summary>
    ''' DimHatDep drives most head proportions: the hat cylinder lengths (1 and 0.8 times it), the
    ''' hinge spans (0.4 times), the Lumenaire1 thickness (0.125 times), the Arm height, the cable
    ''' port heights and every stacking offset. At zero, Hat, HatLower and Lumenaire1 are skipped.
    ''' </summary>
    <InputDouble(4, "DimHatDep", "Hat Depth", 0.07112)> _
    Public DimHatDep As InputDouble

    ''' <summary>
    ''' DimHatWid is used only in the hinge tip height, through (DimHatWid - DimHeadDia) / 2, which
    ''' is 0.018288 with the defaults before a fraction of the head radius is added.
    ''' </summary>
    <InputDouble(5, "DimHatWid", "Hat Width", 0.295148)> _
    Public DimHatWid As InputDouble

    ''' <summary>
    ''' DimHeadDep sets the Housing length as DimHeadDep - 2.325 * DimHatDep and pushes the LED and
    ''' Lumenaire1 further along the head stack.
    ''' </summary>
    <InputDouble(6, "DimHeadDep", "Head Depth", 0.25527)> _
    Public DimHeadDep As InputDouble

    ''' <summary>
    ''' DimHeadDia sets the hat radius and the scaled radii of HatLower, LED and Lumenaire1. It also
    ''' places the hinges just inside the head radius and shortens ArmLower and the cable port X
    ''' offset through DimHToWall - DimHeadDia / 2.
    ''' </summary>
    <InputDouble(7, "DimHeadDia", "Head Diameter", 0.258572)> _
    Public DimHeadDia As InputDouble

    ''' <summary>
    ''' DimHousDia is used only as the Housing cylinder diameter.
    ''' </summary>
    <InputDouble(8, "DimHousDia", "Housing Diameter", 0.381254)> _
    Public DimHousDia As InputDouble

    ''' <summary>
    ''' DimHToWall is both the Arm length along +X and the X offset of every head part. At zero or
    ''' below, the Arm is skipped, but the head parts are still built at that offset.
    ''' </summary>
    <InputDouble(9, "DimHToWall", "Head to Wall Distance", 0.225552)> _
    Public DimHToWall As InputDouble

    <InputDouble(10, "DimLFLen", "Light Fixture Length", 0.416306)> _
    Public DimLFLen As InputDouble

#End Region

#Region "Output Properties"
    ''' <summary>
    ''' DatumPoint1 and the cable ports are not built in ConstructOutputs. EvaluateAssembly creates
    ''' them as business objects and stores them in each output's Output property.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.NoCustomProperty)> _
    Public DatumPoint1 As AssemblyOutput

    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort1 As AssemblyOutput

    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort2 As AssemblyOutput

    <AssemblyOutput(4, "CablePort3")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort3 As AssemblyOutput

#End Region

#Region "Aspects"
    ''' <summary>
    ''' Every solid from ConstructOutputs is assigned into this aspect's Outputs by name. A part
    ''' whose guard fails is simply not assigned in that run.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition
#End Region

#Region "Functions"

#End Region

#Region "Construct Outputs"
    ''' <summary>
    ''' Every part follows the same steps. It computes a local translation and rotation, turns them
    ''' into a matrix with GetTransformationMatrix and, for head parts, combines that matrix with
    ''' the head offset. It then resets the helper's active matrix, creates the shape around the
    ''' origin and moves it with Transform before storing it.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            'Place Code to construct outputs here. All outputs should be constructed in this method.
            Dim oSymbolGeomHelper As New SymbolGeometryHelper

            Dim oTranslationVector As Vector
            Dim oRotationVector As Vector
            Dim oGeom3d As Geometry3d

            ' oOriginMatrix is rebuilt for every part. oTransformMatrix is set once before the
            ' head parts and then reused by all of them to carry each one out to DimHToWall.
            Dim oOriginMatrix As New Matrix4X4, oTransformMatrix As New Matrix4X4
            ' Both collections are replaced with new ones before each use, so points from one
            ' outline never mix into the next.
            Dim oPoints As Collection(Of Position), oColPoints As Collection(Of Position)
            '-----------------------------------
            'physical arm
            If DimHToWall.Value > 0 Then
                ' The rectangle below spans -DimHatDep/2 to +DimHatDep/2 in Z. Lifting it by
                ' DimHatDep/2 puts the Arm between Z = 0 and Z = DimHatDep, which is 0 to 0.07112
                ' with the defaults.
                oTranslationVector = New Vector(0, 0, DimHatDep.Value / 2)
                ' With all three angles zero, GetTransformationMatrix gets W = 1 and X = Y = Z =
                ' 0, so its result is a pure translation.
                oRotationVector = New Vector(0, 0, 0)
                oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oPoints = New Collection(Of Position)
                ' The five points close the rectangle by repeating the first one. The rectangle
                ' lies in the X = 0 plane and spans plus or minus 0.059309 in Y with the defaults.
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                oPoints.Add(New Position(0, DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                oPoints.Add(New Position(0, DimArmWid.Value / 2, DimHatDep.Value / 2, False))
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, DimHatDep.Value / 2, False))
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, -DimHatDep.Value / 2, False))
                ' Sweeping the closed outline along +X by DimHToWall makes the Arm run from X = 0
                ' to X = DimHToWall, the same distance used for the head offset below.
                oGeom3d = New Projection3d(New LineString3d(oPoints), New Vector(1, 0, 0), DimHToWall.Value, True)
                oGeom3d.Transform(oOriginMatrix)
                SimplePhysical.Outputs("Arm") = oGeom3d
            End If

            ' ArmLower length is three quarters of the gap between the origin and the near edge of
            ' the head. With the defaults that is (0.225552 - 0.129286) * 0.75 ≈ 0.0722. A head
            ' diameter of twice DimHToWall or more makes it zero or negative, and the part is
            ' skipped.
            If (DimHToWall.Value - DimHeadDia.Value / 2) * 0.75 > 0 Then
                ' Shifting down by half of DimArmDep - DimHatDep makes ArmLower span Z from
                ' -(DimArmDep - DimHatDep) to 0, directly beneath the Arm. If DimArmDep equals
                ' DimHatDep, the outline has zero height even though the guard above passes.
                oTranslationVector = New Vector(0, 0, -(DimArmDep.Value - DimHatDep.Value) / 2)
                oRotationVector = New Vector(0, 0, 0)
                oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
                oPoints = New Collection(Of Position)
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, -(DimArmDep.Value - DimHatDep.Value) / 2, False))
                oPoints.Add(New Position(0, DimArmWid.Value / 2, -(DimArmDep.Value - DimHatDep.Value) / 2, False))
                oPoints.Add(New Position(0, DimArmWid.Value / 2, (DimArmDep.Value - DimHatDep.Value) / 2, False))
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, (DimArmDep.Value - DimHatDep.Value) / 2, False))
                oPoints.Add(New Position(0, -DimArmWid.Value / 2, -(DimArmDep.Value - DimHatDep.Value) / 2, False))
                oGeom3d = New Projection3d(New LineString3d(oPoints), New Vector(1, 0, 0), (DimHToWall.Value - DimHeadDia.Value / 2) * 0.75, True)
                oGeom3d.Transform(oOriginMatrix)
                SimplePhysical.Outputs("ArmLower") = oGeom3d
            End If

            '------------------------------------
            'Head Geometry of the wall luminaire
            oTranslationVector = New Vector(DimHToWall.Value, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            ' Built once here and shared by every head part. Because the rotation is zero, it only
            ' moves parts by DimHToWall along X.
            oTransformMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            If DimHatDep.Value > 0 Then

                'Place hat Geometry
                oTranslationVector = New Vector(0, 0, DimHatDep.Value)
                ' For angles (0, PI/2, 0), GetTransformationMatrix gets W = Y = √2/2 and X = Z =
                ' 0. Entries 0 to 2 then become (0, 0, -1) and entries 8 to 10 become (1, 0, 0), a
                ' quarter turn about Y. The hat, housing, LED and Lumenaire1 all use this same
                ' rotation.
                oRotationVector = New Vector(0, Math.PI / 2, 0)
                oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
                ' The head offset is combined with the hat's own placement, so the hat follows the
                ' head when DimHToWall changes.
                oOriginMatrix = oTransformMatrix * oOriginMatrix 'Translation for the Hat from the origin
                'PropertyName,WorkingUnit
                'Hat1 Cylinder,Diameter
                'Hat1 Cylinder,Length
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4) 'Alternatively Set Identity matrix
                ' The hat has the full head radius and length DimHatDep, which is 0.129286 and
                ' 0.07112 with the defaults. Its placement is offset by DimHatDep from HatLower's,
                ' which starts at zero.
                oGeom3d = oSymbolGeomHelper.CreateCylinder( _
                OccurrenceConnection, DimHeadDia.Value / 2, _
                DimHatDep.Value)
                oGeom3d.Transform(oOriginMatrix)
                SimplePhysical.Outputs("Hat") = oGeom3d
            End If

            ' DimHatDep * 0.8 > 0 holds exactly when DimHatDep > 0, so Hat and HatLower are either
            ' both built or both skipped.
            If DimHatDep.Value * 0.8 > 0 Then

                oTranslationVector = New Vector(0, 0, 0)
                oRotationVector = New Vector(0, Math.PI / 2, 0)
                oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
                oOriginMatrix = oTransformMatrix * oOriginMatrix 'Translation for the Hat from the origin
                'PropertyName,WorkingUnit
                'Hat2 Cylinder,Diameter
                'Hat2 Cylinder,Length
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4) 'Alternatively Set Identity matrix
                ' HatLower uses 98 percent of the head radius (about 0.1267 with the defaults) and
                ' 80 percent of the hat length, and it sits at the head origin with no extra
                ' offset.
                oGeom3d = oSymbolGeomHelper.CreateCylinder( _
                OccurrenceConnection, DimHeadDia.Value * 0.98 / 2, _
                DimHatDep.Value * 0.8)
                oGeom3d.Transform(oOriginMatrix)
                SimplePhysical.Outputs("HatLower") = oGeom3d
            End If

            'The origin of the geometries symbol is not at the LCS. the transformation matrix will not apply to the below geometries.
            Dim bSymbolMode As Boolean = True

            ' The first lower hinge sits on the +Y side at 98 percent of the head radius and half
            ' the hinge span below the head origin. Its rotation adds a half turn about X to the
            ' quarter turn about Z used by the upper hinges.
            oTranslationVector = New Vector(0, DimHeadDia.Value / 2 * 0.98, -(DimHatDep.Value * 0.4) / 2)
            oRotationVector = New Vector(Math.PI, 0, Math.PI / 2)
            oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oOriginMatrix = oTransformMatrix * oOriginMatrix
            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            'Add square with cutouts
            oColPoints = New Collection(Of Position)
            ' The tip outline is a 0.0254 by 0.00635 rectangle whose low Y edge is at -DimHatDep *
            ' 0.2. It sits at a constant Z of (DimHatWid - DimHeadDia) / 2 plus 2 percent of the
            ' head radius, which is 0.018288 + 0.002586 ≈ 0.02087 with the defaults.
            oColPoints.Add _
            (New Position(0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
            (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oColPoints.Add _
            (New Position(-0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
            (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oColPoints.Add _
            (New Position(-0.0127, 0.00635 - DimHatDep.Value * 0.4 / 2 + 0.0, _
            (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oColPoints.Add _
            (New Position(0.0127, 0.00635 - DimHatDep.Value * 0.4 / 2 + 0.0, _
            (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oColPoints.Add _
            (New Position(0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
            (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            'Add cutouts
            oPoints = New Collection(Of Position)
            ' The base outline is a 0.0254 by DimHatDep * 0.4 rectangle in the Z = 0 plane, 0.0254
            ' by 0.028448 with the defaults. It shares its low Y edge with the tip, so the hinge
            ' tapers toward that side. No guard wraps the hinges, and at DimHatDep zero this base
            ' collapses to a line.
            oPoints.Add _
            (New Position(0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
            (New Position(-0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
            (New Position(-0.0127, DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
            (New Position(0.0127, DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
            (New Position(0.0127, -DimHatDep.Value * 0.4 / 2, 0))

            ' Both outlines have five points with the first one repeated, so the ruled surface
            ' pairs each corner of the base with the matching corner of the tip.
            oGeom3d = New Ruled3d(New LineString3d(oColPoints), New LineString3d(oPoints), True)

            ' Read in groups of four, the first three groups of the extra matrix each hold a
            ' single 1, at positions 1, 2 and 0. It therefore only permutes the coordinate axes
            ' and does not change lengths.
            oGeom3d.Transform(oOriginMatrix * New Matrix4X4( _
            New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower1") = oGeom3d
            '-----------------------------------
            'Place Code to Create Geometry-Hinge.
            bSymbolMode = True

            ' Mirror of the first lower hinge: the Y offset and the quarter turn about Z change
            ' sign, and everything else stays the same.
            oTranslationVector = New Vector(0, -DimHeadDia.Value / 2 * 0.98, -(DimHatDep.Value * 0.4) / 2)
            oRotationVector = New Vector(Math.PI, 0, -Math.PI / 2)
            oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oOriginMatrix = oTransformMatrix * oOriginMatrix
            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            'Add square with cutouts
            oColPoints = New Collection(Of Position)
            oColPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oColPoints.Add _
               (New Position(-0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oColPoints.Add _
               (New Position(-0.0127, 0.00635 - DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oColPoints.Add _
               (New Position(0.0127, 0.00635 - DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            oColPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.02))
            'Add cutouts
            oPoints = New Collection(Of Position)
            oPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(-0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(-0.0127, DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(0.0127, DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oGeom3d = New Ruled3d(New LineString3d(oColPoints), New LineString3d(oPoints), True)

            oGeom3d.Transform(oOriginMatrix * New Matrix4X4( _
            New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeLower2") = oGeom3d

            bSymbolMode = True

            ' The upper hinges sit at 99 percent of the head radius and half the hinge span above
            ' the head origin, without the half turn about X. Their tip height uses 1 percent of
            ' the head radius instead of 2 percent.
            oTranslationVector = New Vector(0, DimHeadDia.Value / 2 * 0.99, DimHatDep.Value * 0.4 / 2)
            oRotationVector = New Vector(0, 0, Math.PI / 2)
            oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oOriginMatrix = oTransformMatrix * oOriginMatrix
            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            'Add square with cutouts
            oColPoints = New Collection(Of Position)
            oColPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oColPoints.Add _
               (New Position(-0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oColPoints.Add _
               (New Position(-0.0127, 0.00635 - DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oColPoints.Add _
               (New Position(0.0127, 0.00635 - DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oColPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            'Add cutouts
            oPoints = New Collection(Of Position)
            oPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(-0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(-0.0127, DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(0.0127, DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oGeom3d = New Ruled3d(New LineString3d(oColPoints), New LineString3d(oPoints), True)
            oGeom3d.Transform(oOriginMatrix * New Matrix4X4( _
            New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper1") = oGeom3d
            '-----------------------------------
            'Place Code to Create Geometry-Hinge.
            bSymbolMode = True

            ' Mirror of the first upper hinge on the -Y side, with the quarter turn about Z
            ' reversed.
            oTranslationVector = New Vector(0, -DimHeadDia.Value / 2 * 0.99, DimHatDep.Value * 0.4 / 2)
            oRotationVector = New Vector(0, 0, -Math.PI / 2)
            oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oOriginMatrix = oTransformMatrix * oOriginMatrix
            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            'Add square with cutouts
            oColPoints = New Collection(Of Position)
            oColPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oColPoints.Add _
               (New Position(-0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oColPoints.Add _
               (New Position(-0.0127, 0.00635 - DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oColPoints.Add _
               (New Position(0.0127, 0.00635 - DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            oColPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2 + 0.0, _
               (DimHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
            'Add cutouts
            oPoints = New Collection(Of Position)
            oPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(-0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(-0.0127, DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(0.0127, DimHatDep.Value * 0.4 / 2, 0))
            oPoints.Add _
               (New Position(0.0127, -DimHatDep.Value * 0.4 / 2, 0))
            oGeom3d = New Ruled3d(New LineString3d(oColPoints), New LineString3d(oPoints), True)
            oGeom3d.Transform(oOriginMatrix * New Matrix4X4( _
            New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("HingeUpper2") = oGeom3d

            '-----------------------------------
            If DimHeadDep.Value - DimHatDep.Value * 2.325 > 0 Then
                ' Housing length is DimHeadDep - 2.325 * DimHatDep, which is 0.25527 - 0.165354 =
                ' 0.089916 with the defaults. The part is skipped once 2.325 times DimHatDep
                ' reaches DimHeadDep. Its start offset of -0.8 * DimHatDep matches HatLower's
                ' length.
                oTranslationVector = New Vector(0, 0, -DimHatDep.Value * 0.8)
                oRotationVector = New Vector(0, Math.PI / 2, 0)
                oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
                oOriginMatrix = oTransformMatrix * oOriginMatrix 'Translation for the Housing from the origin
                'PropertyName,WorkingUnit
                'HousingCyl Cylinder,Diameter
                'HousingCyl Cylinder,Length
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4) 'Alternatively Set Identity matrix
                oGeom3d = oSymbolGeomHelper.CreateCylinder( _
                OccurrenceConnection, DimHousDia.Value / 2, _
                DimHeadDep.Value - DimHatDep.Value * 2.325)
                oGeom3d.Transform(oOriginMatrix)
                SimplePhysical.Outputs("Housing") = oGeom3d
            End If

            'Place Code to Create Geometry-Reflector.
            Dim bSurfaceMode As Boolean = True
            ' The LED offset is -(DimHeadDep - 1.4 * DimHatDep), which is the Lumenaire1 offset
            ' plus its thickness of 0.125 * DimHatDep, or -0.155702 with the defaults. The LED is
            ' built even when the Housing guard fails, using the same formula.
            oTranslationVector = New Vector(0, 0, -(DimHeadDep.Value - DimHatDep.Value * 2.325 + _
                                          DimHatDep.Value * 0.925))
            oRotationVector = New Vector(0, Math.PI / 2, 0)
            oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oOriginMatrix = oTransformMatrix * oOriginMatrix
            oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4)
            ' The dish uses 80 percent of the head radius and DimHatDep * 0.4 for both remaining
            ' arguments, which is 0.103429 and 0.028448 with the defaults.
            oGeom3d = oSymbolGeomHelper.CreateEllipticalDish(OccurrenceConnection, _
                DimHeadDia.Value * 0.8 / 2, DimHatDep.Value * 0.4, DimHatDep.Value * 0.4)
            oGeom3d.Transform(oOriginMatrix)
            SimplePhysical.Outputs("LED") = oGeom3d


            ' As with the hat, DimHatDep * 0.125 > 0 is the same test as DimHatDep > 0.
            If DimHatDep.Value * 0.125 > 0 Then
                ' The offset equals the Housing offset minus the Housing length, -(0.8 * DimHatDep
                ' + DimHeadDep - 2.325 * DimHatDep), which is -0.146812 with the defaults.
                oTranslationVector = New Vector(0, 0, -(DimHatDep.Value * 0.8 + _
                                             (DimHeadDep.Value - DimHatDep.Value * 2.325)))
                oRotationVector = New Vector(0, Math.PI / 2, 0)
                oOriginMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
                oOriginMatrix = oTransformMatrix * oOriginMatrix 'Translation for the Lumen from the Head origin
                'PropertyName,WorkingUnit
                'Lumenaire1 Cylinder,Diameter
                'Lumenaire1 Cylinder,Length
                oSymbolGeomHelper.SetActiveMatrix(New Matrix4X4) 'Alternatively Set Identity matrix
                ' The disc uses 90 percent of the head radius and is 0.00889 thick with the
                ' defaults.
                oGeom3d = oSymbolGeomHelper.CreateCylinder( _
                    OccurrenceConnection, DimHeadDia.Value * 0.9 / 2, _
                    DimHatDep.Value * 0.125)
                oGeom3d.Transform(oOriginMatrix)
                SimplePhysical.Outputs("Lumenaire1") = oGeom3d
            End If

            '---------HingeToArmWall------------------------
            oTranslationVector = New Vector(DimHToWall.Value, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oTranslationVector = New Vector(DimHToWall.Value, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oTranslationVector = New Vector(DimHToWall.Value, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oTranslationVector = New Vector(DimHToWall.Value, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oTranslationVector = New Vector(DimHToWall.Value, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
            oTranslationVector = New Vector(DimHToWall.Value, 0, 0)
            oRotationVector = New Vector(0, 0, 0)
            oTransformMatrix = GetTransformationMatrix(oTranslationVector, oRotationVector)
        Catch ex As Exception
            ' Throw with no argument rethrows the caught exception with its original stack trace,
            ' so the Try block adds no handling of its own.
            Throw
        End Try
    End Sub
#End Region

#Region "Evaluate"
    ''' <summary>
    ''' Each non-graphic output follows the same pattern. An output the user deleted is left alone,
    ''' a missing one is created, and an existing one is re-evaluated only while the user has not
    ''' taken control of it. CanDeleteIndependently is then set to whether the user controls it.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must come first, because every Create and Evaluate port method reads _equipment
            ' for the part number and placement matrix.
            _equipment = Me.Occurrence

            If Me.DatumPoint1.HasBeenDeletedByUser = False Then
                If Me.DatumPoint1.Output Is Nothing Then
                    ' Each Create method already calls its matching Evaluate method, so a new
                    ' output is positioned as soon as it is created.
                    Me.DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output) = False Then
                        EvaluateDatumPoint1(Me.DatumPoint1.Output)
                    End If
                End If
                Me.DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.DatumPoint1.Output)
            End If

            If Me.CablePort1.HasBeenDeletedByUser = False Then
                If Me.CablePort1.Output Is Nothing Then
                    Me.CablePort1.Output = CreateCablePort1()
                Else
                    If Me.IsBehaviorControlledByUser(Me.CablePort1.Output) = False Then
                        EvaluateCablePort1(Me.CablePort1.Output)
                    End If
                End If
                Me.CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort1.Output)
            End If

            If Me.CablePort2.HasBeenDeletedByUser = False Then
                If Me.CablePort2.Output Is Nothing Then
                    Me.CablePort2.Output = CreateCablePort2()
                Else
                    If Me.IsBehaviorControlledByUser(Me.CablePort2.Output) = False Then
                        EvaluateCablePort2(Me.CablePort2.Output)
                    End If
                End If
                Me.CablePort2.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort2.Output)
            End If

            If Me.CablePort3.HasBeenDeletedByUser = False Then
                If Me.CablePort3.Output Is Nothing Then
                    Me.CablePort3.Output = CreateCablePort3()
                Else
                    If Me.IsBehaviorControlledByUser(Me.CablePort3.Output) = False Then
                        EvaluateCablePort3(Me.CablePort3.Output)
                    End If
                End If
                Me.CablePort3.CanDeleteIndependently = Me.IsBehaviorControlledByUser(Me.CablePort3.Output)
            End If

            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Construct Ports"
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
            FlowDirection = CInt(pipePortDef.FlowDirection)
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
    ''' Builds port 1 from the equipment part's number, port index 1 and the equipment itself, then
    ''' positions it through EvaluateCablePort1 before EvaluateAssembly stores it.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim eSPCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        eSPCablePort.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim businessObject As BusinessObject = eSPCablePort
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Places port 1 by multiplying the equipment's matrix by a local transform, so the port moves
    ''' and turns with the equipment. Location is the origin of the product and NormalVector is its
    ''' X axis.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim eSPCablePort As CablePort = DirectCast(businessObject, CablePort)

        'For Manual Placement type you need not associate the Occurrence. For other types you need to associate the Occ.
        eSPCablePort.PortConstraint.PortPlacementType = PortPlacementType.Manual

        Dim oOrigin As Vector
        Dim oRefDir As Vector
        ' X is half the ArmLower length, (0.225552 - 0.129286) * 0.75 / 2 ≈ 0.0361 with the
        ' defaults. Z = DimHatDep puts the port level with the top of the Arm, at 0.07112.
        oOrigin = New Vector((DimHToWall.Value - DimHeadDia.Value / 2) * 0.75 / 2, 0, DimHatDep.Value)
        ' Although held in a Vector, these values are rotation angles. (0, PI/2, 0) is the same
        ' quarter turn about Y used by the head parts, giving (0, 0, -1) in entries 0 to 2 of the
        ' local matrix.
        oRefDir = New Vector(0, Math.PI / 2, 0)
        'Transforms the RefDir vector to Occ coordinate system and pass it to EPP

        Dim oMatrix As Matrix4X4 = _equipment.Matrix
        Dim oTransMatrix As Matrix4X4 = GetTransformationMatrix(oOrigin, oRefDir)
        oMatrix *= oTransMatrix
        eSPCablePort.Location = oMatrix.Origin
        eSPCablePort.NormalVector = oMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Same steps as CreateCablePort1, with port index 2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim eSPCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        eSPCablePort.PortConstraint.ReferenceGeometry = Me.CablePort2.Output
        Dim businessObject As BusinessObject = eSPCablePort
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim eSPCablePort As CablePort = DirectCast(businessObject, CablePort)

        'For Manual Placement type you need not associate the Occurrence. For other types you need to associate the Occ.
        eSPCablePort.PortConstraint.PortPlacementType = PortPlacementType.Manual

        Dim oOrigin As Vector
        Dim oRefDir As Vector
        ' Port 2 has the same X as port 1 and sits on the +Y side face of the arm at 0.059309 with
        ' the defaults. Its Z is DimHatDep / 2 - (DimArmDep - DimHatDep) / 2, the midpoint between
        ' the bottom of ArmLower and the top of the Arm: 0.03556 - 0.023241 = 0.012319 with the
        ' defaults.
        oOrigin = New Vector((DimHToWall.Value - DimHeadDia.Value / 2) * 0.75 / 2, DimArmWid.Value / 2, _
                             DimHatDep.Value / 2 - (DimArmDep.Value - DimHatDep.Value) / 2)
        ' For (0, 0, PI/2), GetTransformationMatrix gets W = Z = √2/2 and X = Y = 0, so entries 0
        ' to 2 become (0, 1, 0), a quarter turn about Z.
        oRefDir = New Vector(0, 0, Math.PI / 2)
        'Transforms the RefDir vector to Occ coordinate system and pass it to EPP

        Dim oMatrix As Matrix4X4 = _equipment.Matrix
        Dim oTransMatrix As Matrix4X4 = GetTransformationMatrix(oOrigin, oRefDir)
        oMatrix *= oTransMatrix
        eSPCablePort.Location = oMatrix.Origin
        eSPCablePort.NormalVector = oMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Same steps as the other create methods, with port index 3.
    ''' </summary>
    Private Function CreateCablePort3() As BusinessObject
        Dim eSPCablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        eSPCablePort.PortConstraint.ReferenceGeometry = Me.CablePort3.Output
        Dim businessObject As BusinessObject = eSPCablePort
        EvaluateCablePort3(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim eSPCablePort As CablePort = DirectCast(businessObject, CablePort)

        'For Manual Placement type you need not associate the Occurrence. For other types you need to associate the Occ.
        eSPCablePort.PortConstraint.PortPlacementType = PortPlacementType.Manual

        Dim oOrigin As Vector
        Dim oRefDir As Vector
        ' Port 3 takes port 2's position mirrored to the -Y side face, keeping the same X and Z
        ' and the same quarter turn about Z.
        oOrigin = New Vector((DimHToWall.Value - DimHeadDia.Value / 2) * 0.75 / 2, -DimArmWid.Value / 2, _
                          DimHatDep.Value / 2 - (DimArmDep.Value - DimHatDep.Value) / 2)
        oRefDir = New Vector(0, 0, Math.PI / 2)
        'Transforms the RefDir vector to Occ coordinate system and pass it to EPP

        Dim oMatrix As Matrix4X4 = _equipment.Matrix
        Dim oTransMatrix As Matrix4X4 = GetTransformationMatrix(oOrigin, oRefDir)
        oMatrix *= oTransMatrix
        eSPCablePort.Location = oMatrix.Origin
        eSPCablePort.NormalVector = oMatrix.XAxis
    End Sub


#End Region

#Region "Datum Point"
    ''' <summary>
    ''' Creates the datum as an axis-aspect shape along X at the symbol origin, then positions it
    ''' through EvaluateDatumPoint1 before returning it.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject

        Dim translation As New Position(0, 0, 0)
        'Shape 1 - Name = "DatumPoint1"
        Dim eSPGenericShape As GenericShape = Me.CreateDatumShape("DatumPoint1", AspectID.Axis, Services.AxisDirection.X, translation, False)
        Dim businessObject As BusinessObject = eSPGenericShape
        EvaluateDatumPoint1(businessObject)
        Return businessObject

    End Function
    ''' <summary>
    ''' Keeps the datum at the parent's origin. EvaluateAssembly calls this on each evaluation
    ''' unless the user controls the datum.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim eSPGenericShape As GenericShape = DirectCast(businessObject, GenericShape)
        Dim oPosition As New Position(0, 0, 0)
        Me.SetChildPositonRelativeToParent(eSPGenericShape, oPosition)
    End Sub

#End Region

    ''' <summary>
    ''' Builds a Matrix4X4 from a translation and three rotation angles by way of a unit quaternion.
    ''' eulerAngles.X feeds sinAngleOverTwoZ and cosAngleOverTwoZ, eulerAngles.Y feeds the terms
    ''' ending in X, and eulerAngles.Z feeds those ending in Y. With that mapping, X, Y, Z and W
    ''' below match the standard quaternion for a turn about X by eulerAngles.X, about Y by
    ''' eulerAngles.Y and about Z by eulerAngles.Z.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        Dim sinAngleOverTwoX As Double = Math.Sin((eulerAngles.Y) / 2)
        Dim cosAngleOverTwoX As Double = Math.Cos((eulerAngles.Y) / 2)
        Dim sinAngleOverTwoY As Double = Math.Sin((eulerAngles.Z) / 2)
        Dim cosAngleOverTwoY As Double = Math.Cos((eulerAngles.Z) / 2)
        Dim sinAngleOverTwoZ As Double = Math.Sin((eulerAngles.X) / 2)
        Dim cosAngleOverTwoZ As Double = Math.Cos((eulerAngles.X) / 2)

        Dim cosOverTwoY_cosOverTwoZ = cosAngleOverTwoX * cosAngleOverTwoY
        Dim sinOverTwoX_sinOverTwoY = sinAngleOverTwoX * sinAngleOverTwoY

        Dim X As Double = sinAngleOverTwoZ * cosOverTwoY_cosOverTwoZ - cosAngleOverTwoZ * sinOverTwoX_sinOverTwoY
        Dim Y As Double = cosAngleOverTwoZ * sinAngleOverTwoX * cosAngleOverTwoY + sinAngleOverTwoZ * cosAngleOverTwoX * sinAngleOverTwoY
        Dim Z As Double = cosAngleOverTwoZ * cosAngleOverTwoX * sinAngleOverTwoY - sinAngleOverTwoZ * sinAngleOverTwoX * cosAngleOverTwoY
        Dim W As Double = cosAngleOverTwoZ * cosOverTwoY_cosOverTwoZ + sinAngleOverTwoZ * sinOverTwoX_sinOverTwoY

        Dim oReturnMatrix As New Matrix4X4
        ' Entries 0 to 10 follow the standard quaternion-to-rotation formula, with entries 3, 7
        ' and 11 set to zero. Entries 0 to 2 hold the image of the X axis, 4 to 6 the Y axis and 8
        ' to 10 the Z axis.
        oReturnMatrix.SetIndexValue(0, W * W + X * X - Y * Y - Z * Z)
        oReturnMatrix.SetIndexValue(1, (2 * X * Y + 2 * W * Z))
        oReturnMatrix.SetIndexValue(2, (2 * X * Z - 2 * W * Y))
        oReturnMatrix.SetIndexValue(3, 0)
        oReturnMatrix.SetIndexValue(4, (2 * X * Y - 2 * W * Z))
        oReturnMatrix.SetIndexValue(5, (W * W - X * X + Y * Y - Z * Z))
        oReturnMatrix.SetIndexValue(6, (2 * Y * Z + 2 * W * X))
        oReturnMatrix.SetIndexValue(7, 0)
        oReturnMatrix.SetIndexValue(8, (2 * X * Z + 2 * W * Y))
        oReturnMatrix.SetIndexValue(9, (2 * Y * Z - 2 * W * X))
        oReturnMatrix.SetIndexValue(10, (W * W - X * X - Y * Y + Z * Z))
        oReturnMatrix.SetIndexValue(11, 0)
        ' The translation goes into entries 12 to 14 with entry 15 set to 1. It becomes the matrix
        ' origin as given and is not changed by the rotation.
        oReturnMatrix.SetIndexValue(12, (translation.X))
        oReturnMatrix.SetIndexValue(13, (translation.Y))
        oReturnMatrix.SetIndexValue(14, (translation.Z))
        oReturnMatrix.SetIndexValue(15, 1)

        Return oReturnMatrix
    End Function

    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    '''' <summary>
    '''' Method to Evaluate CG for Occurrence
    '''' </summary>

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

End Class
