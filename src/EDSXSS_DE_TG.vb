' Builds the 3D symbol of a catalog equipment part from ten size inputs, plus a datum point and a
' cable port. ConstructOutputs models each solid in local coordinates and places it with a matrix
' from GetTransformationMatrix, which turns a translation and Euler angles into a transform
' through a quaternion. It stores each placed solid under a named output of the Physical aspect.
' Several solids are skipped when their governing size is not positive, so the set of outputs
' varies. EvaluateAssembly separately creates or refreshes the datum point at the origin and the
' cable port, which it places at the Hub1 offset mapped through the equipment's own matrix.
Option Explicit On

Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' The class overrides ConstructOutputs to draw the symbol geometry and EvaluateAssembly to
''' maintain the DatumPoint1 and CablePort1 assembly outputs. It also implements ICustomWeightCG.
''' </summary>
<CacheOption(CacheOptionType.Assembly)> _
<VariableOutputs>
<SymbolVersionAttribute("1.0.0.0")> _
Public Class EDSXSS_DE_TG

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    'Define Equipment

    Private _equipment As Equipment

    'Parameters Declarations

    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Each InputDouble attribute gives the input's index, name, description and default value. The
    ''' catalog part takes index 1 and the sizes take 2 to 11. The worked numbers further down use
    ''' these defaults.
    ''' </summary>
    <InputDouble(2, "DimB", "B", 0.129286)> _
    Public DimB As InputDouble
    ''' <summary>
    ''' Used as a diameter: the bolt hole cylinders take half of it as radius, MountPlate1's width
    ''' includes it, and MountPlate2 is 2 × DimBHDia wide.
    ''' </summary>
    <InputDouble(3, "DimBHDia", "Bolt Hole Diameter", 0.008636)> _
    Public DimBHDia As InputDouble
    ''' <summary>
    ''' DimBHGap1 and DimBHGap2 are full spacings. The two bolt holes sit at plus and minus half of
    ''' each, so the defaults put them at Y ±0.033401 and Z ±0.074676, on diagonally opposite
    ''' corners.
    ''' </summary>
    <InputDouble(4, "DimBHGap1", "Bolt Hole Gap 1", 0.066802)> _
    Public DimBHGap1 As InputDouble
    <InputDouble(5, "DimBHGap2", "Bolt Hole Gap 2", 0.149352)> _
    Public DimBHGap2 As InputDouble
    ''' <summary>
    ''' DimC sets the enclosure's Y extent (±DimC/2). Most front details take their Y offsets or
    ''' lengths as fractions of it: 0.05, 0.35, 0.4 and 0.45.
    ''' </summary>
    <InputDouble(6, "DimC", "C", 0.182626)> _
    Public DimC As InputDouble
    ''' <summary>
    ''' DimD is the overall depth along -X. The ExtrudedSolid1/2 profiles and the switch lengths use
    ''' DimD - (DimG + 0.03), which is 0.025626 with the defaults. The two holes sit at 0.95 × DimD.
    ''' </summary>
    <InputDouble(7, "DimD", "D", 0.13335)> _
    Public DimD As InputDouble
    ''' <summary>
    ''' DimE is the hub length and the Z thickness of both mounting plates; a value of zero or less
    ''' drops Hub1.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.020574)> _
    Public DimE As InputDouble
    ''' <summary>
    ''' DimF is both the hub radius and the hub's X offset, and EvaluateCablePort1 uses the same
    ''' offset, so the hub and the cable port move together when it changes.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.01905)> _
    Public DimF As InputDouble
    ''' <summary>
    ''' DimG is the enclosure body depth. At zero or below, Enclosure1 is skipped, but
    ''' EnclosureCover1, the nuts and the ExtrudedSolid3/4 pieces are still placed relative to
    ''' -DimG.
    ''' </summary>
    <InputDouble(10, "DimG", "G", 0.077724)> _
    Public DimG As InputDouble
    ''' <summary>
    ''' DimH is the extrusion length of both bolt holes and both mounting plates; a value of zero or
    ''' less skips all four of those outputs.
    ''' </summary>
    <InputDouble(11, "DimH", "H", 0.011938)> _
    Public DimH As InputDouble

    'Output Declarations

    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagementAttribute("IJUADATUMSHAPE", CustomPropertyStatus.ReadOnly)> _
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Filled by EvaluateAssembly through CreateCablePort1 and EvaluateCablePort1, not by
    ''' ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnlyComCalc)> _
    Public CablePort1 As AssemblyOutput

    'Aspect Declarations

    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

    'Methods

    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        ' Converts a translation and Euler angles in radians about X, Y and Z into a 4×4 placement
        ' matrix. The half-angle sines and cosines form a unit quaternion, which gives the 3×3
        ' rotation in indices 0–10. The translation goes into indices 12–14, with 1 at index 15.
        ' The result is returned untyped, which is why EvaluateCablePort1 wraps it in CType to
        ' Matrix4X4.
        Dim scy As Double
        Dim ccy As Double
        Dim scz As Double
        Dim ccz As Double
        Dim scx As Double
        Dim ccx As Double
        scy = Math.Sin(eulerAngles.Y / 2)
        ccy = Math.Cos(eulerAngles.Y / 2)
        scz = Math.Sin(eulerAngles.Z / 2)
        ccz = Math.Cos(eulerAngles.Z / 2)
        scx = Math.Sin(eulerAngles.X / 2)
        ccx = Math.Cos(eulerAngles.X / 2)
        Dim a As Double
        Dim b As Double
        Dim c As Double
        Dim d As Double
        ' g is the quaternion's scalar part and c, d and e are its three vector components. Zero
        ' angles give g = 1 and c = d = e = 0, so the matrix is the identity plus the translation.
        a = ccy * ccz
        b = scy * scz
        c = scx * a - ccx * b
        d = ccx * scy * ccz + scx * ccy * scz
        Dim e As Double
        e = ccx * ccy * scz - scx * scy * ccz
        Dim g As Double
        g = ccx * a + scx * b
        Dim rtn As New Matrix4X4()
        ' Worked case rot = (0, 0, π): the Z half-angle sine is 1 and its cosine 0, so e = 1 and g
        ' = c = d = 0. That puts -1 at indices 0 and 5 and 1 at index 10, a half-turn about Z that
        ' negates X and Y.
        rtn.SetIndexValue(0, g * g + c * c - d * d - e * e)
        rtn.SetIndexValue(1, 2 * c * d + 2 * g * e)
        rtn.SetIndexValue(2, 2 * c * e - 2 * g * d)
        rtn.SetIndexValue(3, 0)

        rtn.SetIndexValue(4, 2 * c * d - 2 * g * e)
        rtn.SetIndexValue(5, g * g - c * c + d * d - e * e)
        rtn.SetIndexValue(6, 2 * d * e + 2 * g * c)
        rtn.SetIndexValue(7, 0)

        rtn.SetIndexValue(8, 2 * c * e + 2 * g * d)
        rtn.SetIndexValue(9, 2 * d * e - 2 * g * c)
        rtn.SetIndexValue(10, g * g - c * c - d * d + e * e)
        rtn.SetIndexValue(11, 0)

        ' The translation is stored apart from the rotation rows and is not rotated, so a
        ' transformed solid's local origin lands exactly on the given translation.
        rtn.SetIndexValue(12, translation.X)
        rtn.SetIndexValue(13, translation.Y)
        rtn.SetIndexValue(14, translation.Z)
        rtn.SetIndexValue(15, 1)

        Return rtn

    End Function

    'Construct Outputs

    Protected Overrides Sub ConstructOutputs()
        ' Every block below follows the same steps: build trans and rot, get the matrix,
        ' premultiply it by symbolMatrix, reset the helper's active matrix, create the solid about
        ' the local origin, transform it, and assign it to a named Physical output.
        Try

            'Variable Declarations

            Dim symbolGeomHelper As SymbolGeometryHelper
            Dim trans As Vector
            Dim rot As Vector
            Dim cp As ControlPoint
            Dim geom3d As Geometry3d
            Dim parentBO As BusinessObject
            Dim _posCol As Collection(Of Position)
            Dim _posList As List(Of Position)

            'Create object for SymbolGeometryHelper  
            symbolGeomHelper = New SymbolGeometryHelper()

            'Create Symbol Occurrence Matrix
            Dim tf As Matrix4X4 = New Matrix4X4
            Dim symbolMatrix As Matrix4X4 = New Matrix4X4
            trans = New Vector(0.0, 0.0, 0.0)
            rot = New Vector(0.0, 0.0, 0.0)
            ' Zero translation and rotation make symbolMatrix the identity, so the symbolMatrix *
            ' tf products below leave each placement unchanged.
            symbolMatrix = GetTransformationMatrix(trans, rot)

            ' The comparison binds as (DimH.Value > 0) = True. When it is False, no BoltHole1
            ' output is assigned at all, rather than a zero-length cylinder.
            If DimH.Value > 0 = True Then
                trans = New Vector(0.0, DimBHGap1.Value / 2, DimBHGap2.Value / 2)
                rot = New Vector(0.0, 0.0, Math.PI)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                ' The active matrix is reset to a freshly constructed matrix before each solid, so
                ' CreateCylinder works in local coordinates and only the following Transform
                ' positions the result.
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                ' The radius is DimBHDia/2 and the length is DimH; with the defaults that is
                ' 0.004318 by 0.011938.
                geom3d = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("BoltHole1") = geom3d
            End If

            ' BoltHole2 mirrors BoltHole1 through the origin by taking the opposite sign on both
            ' gaps.
            If DimH.Value > 0 = True Then
                trans = New Vector(0.0, -DimBHGap1.Value / 2, -DimBHGap2.Value / 2)
                rot = New Vector(0.0, 0.0, Math.PI)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                geom3d = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("BoltHole2") = geom3d
            End If

            ' Enclosure1 is a DimC by DimB rectangle in the local YZ plane, extruded DimG along
            ' +X. The half-turn about Z maps that extrusion onto -X, so the body spans X from
            ' -DimG to 0.
            If DimG.Value > 0 = True Then
                trans = New Vector(0.0, 0.0, 0.0)
                rot = New Vector(0.0, 0.0, Math.PI)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                _posCol = New Collection(Of Position)
                ' The fifth position repeats the first so the LineString3d closes the profile for
                ' the projection; every profile below closes the same way.
                _posCol.Add(New Position(0.0, -DimC.Value / 2, -DimB.Value / 2, False))
                _posCol.Add(New Position(0.0, DimC.Value / 2, -DimB.Value / 2, False))
                _posCol.Add(New Position(0.0, DimC.Value / 2, DimB.Value / 2, False))
                _posCol.Add(New Position(0.0, -DimC.Value / 2, DimB.Value / 2, False))
                _posCol.Add(New Position(0.0, -DimC.Value / 2, -DimB.Value / 2, False))
                geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), DimG.Value, True)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("Enclosure1") = geom3d
            End If

            Dim symbol1 As Boolean
            symbol1 = True
            ' EnclosureCover1 is always built, from the same rectangle with a fixed thickness of
            ' 0.01. Translated to -DimG and turned about Z, it spans X from -DimG - 0.01 to -DimG.
            ' The nuts and ExtrudedSolid3/4 sit at -(DimG + 0.01), on its outer face.
            trans = New Vector(-DimG.Value, 0.0, 0.0)
            rot = New Vector(0.0, 0.0, Math.PI)
            tf = GetTransformationMatrix(trans, rot)
            tf = symbolMatrix * tf
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            _posCol = New Collection(Of Position)
            _posCol.Add(New Position(0.0, -DimC.Value / 2, -DimB.Value / 2, False))
            _posCol.Add(New Position(0.0, DimC.Value / 2, -DimB.Value / 2, False))
            _posCol.Add(New Position(0.0, DimC.Value / 2, DimB.Value / 2, False))
            _posCol.Add(New Position(0.0, -DimC.Value / 2, DimB.Value / 2, False))
            _posCol.Add(New Position(0.0, -DimC.Value / 2, -DimB.Value / 2, False))
            geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), 0.01, True)
            geom3d.Transform(tf)
            SimplePhysical.Outputs("EnclosureCover1") = geom3d

            'Symbol
            'Parent
            Dim symbol2 As Boolean
            symbol2 = True
            ' ExtrudedSolid1 and ExtrudedSolid2 share a trapezoid profile extruded 0.005, placed
            ' at X = -DimD. It is 0.2 × DimB wide at its local origin and 0.5 × DimB wide at depth
            ' DimD - (DimG + 0.03). The two differ only in Y offset: -0.45 × DimC versus +0.05 ×
            ' DimC.
            trans = New Vector(-DimD.Value, -DimC.Value * 0.45, 0.0)
            rot = New Vector(0.0, 0.0, Math.PI / 2)
            tf = GetTransformationMatrix(trans, rot)
            tf = symbolMatrix * tf
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            _posCol = New Collection(Of Position)
            _posCol.Add(New Position(0.0, 0.0, -DimB.Value * 0.1))
            ' When DimD equals DimG + 0.03, this depth is 0 and all profile points lie at Y = 0.
            ' Below that, the wide end falls on the other side of the origin.
            _posCol.Add(New Position(0.0, -(DimD.Value - (DimG.Value + 0.03)), -DimB.Value * 0.25))
            _posCol.Add(New Position(0.0, -(DimD.Value - (DimG.Value + 0.03)), DimB.Value * 0.25))
            _posCol.Add(New Position(0.0, 0.0, DimB.Value * 0.1))
            _posCol.Add(New Position(0.0, 0.0, -DimB.Value * 0.1))
            geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), 0.005, True)
            geom3d.Transform(tf)
            SimplePhysical.Outputs("ExtrudedSolid1") = geom3d

            'child
            Dim symbol3 As Boolean
            symbol3 = True
            trans = New Vector(-DimD.Value, DimC.Value * 0.05, 0.0)
            rot = New Vector(0.0, 0.0, Math.PI / 2)
            tf = GetTransformationMatrix(trans, rot)
            tf = symbolMatrix * tf
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            _posCol = New Collection(Of Position)
            _posCol.Add(New Position(0.0, 0.0, -DimB.Value * 0.1))
            _posCol.Add(New Position(0.0, -(DimD.Value - (DimG.Value + 0.03)), -DimB.Value * 0.25))
            _posCol.Add(New Position(0.0, -(DimD.Value - (DimG.Value + 0.03)), DimB.Value * 0.25))
            _posCol.Add(New Position(0.0, 0.0, DimB.Value * 0.1))
            _posCol.Add(New Position(0.0, 0.0, -DimB.Value * 0.1))
            geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), 0.005, True)
            geom3d.Transform(tf)
            SimplePhysical.Outputs("ExtrudedSolid2") = geom3d

            'Symbol
            If DimC.Value * 0.4 > 0 = True Then
                ' ExtrudedSolid3 and ExtrudedSolid4 need DimC > 0 because their extrusion length
                ' is 0.4 × DimC. Their profile is 0.7 × DimB wide at the base and 0.5 × DimB wide
                ' 0.02 out. They sit on the cover face at Y = ∓0.45 × DimC.
                trans = New Vector(-DimG.Value - 0.01, -DimC.Value * 0.45, 0.0)
                rot = New Vector(0.0, 0.0, Math.PI / 2)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                _posCol = New Collection(Of Position)
                _posCol.Add(New Position(0.0, 0.0, -DimB.Value * 0.35))
                _posCol.Add(New Position(0.0, 0.02, -DimB.Value * 0.25))
                _posCol.Add(New Position(0.0, 0.02, DimB.Value * 0.25))
                _posCol.Add(New Position(0.0, 0.0, DimB.Value * 0.35))
                _posCol.Add(New Position(0.0, 0.0, -DimB.Value * 0.35))
                geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), DimC.Value * 0.4, True)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("ExtrudedSolid3") = geom3d
            End If

            If DimC.Value * 0.4 > 0 = True Then
                trans = New Vector(-DimG.Value - 0.01, DimC.Value * 0.45, 0.0)
                ' Apart from the +0.45 × DimC offset, ExtrudedSolid4 differs from ExtrudedSolid3
                ' only by the extra π about Y in its rotation vector.
                rot = New Vector(0.0, Math.PI, Math.PI / 2)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                _posCol = New Collection(Of Position)
                _posCol.Add(New Position(0.0, 0.0, -DimB.Value * 0.35))
                _posCol.Add(New Position(0.0, 0.02, -DimB.Value * 0.25))
                _posCol.Add(New Position(0.0, 0.02, DimB.Value * 0.25))
                _posCol.Add(New Position(0.0, 0.0, DimB.Value * 0.35))
                _posCol.Add(New Position(0.0, 0.0, -DimB.Value * 0.35))
                geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), DimC.Value * 0.4, True)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("ExtrudedSolid4") = geom3d
            End If

            'Symbol
            Dim symbol4 As Boolean
            symbol4 = True
            ' Hole1 and Hole2 are fixed cylinders of radius 0.004 and length 0.005 at X = -0.95 ×
            ' DimD, on the same Y offsets as ExtrudedSolid1 and ExtrudedSolid2.
            trans = New Vector(-DimD.Value * 0.95, -DimC.Value * 0.45, 0.0)
            rot = New Vector(0.0, 0.0, Math.PI / 2)
            tf = GetTransformationMatrix(trans, rot)
            tf = symbolMatrix * tf
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            geom3d = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, 0.004, 0.005)
            geom3d.Transform(tf)
            SimplePhysical.Outputs("Hole1") = geom3d

            Dim symbol5 As Boolean
            symbol5 = True
            trans = New Vector(-DimD.Value * 0.95, DimC.Value * 0.05, 0.0)
            rot = New Vector(0.0, 0.0, Math.PI / 2)
            tf = GetTransformationMatrix(trans, rot)
            tf = symbolMatrix * tf
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            geom3d = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, 0.004, 0.005)
            geom3d.Transform(tf)
            SimplePhysical.Outputs("Hole2") = geom3d

            ' Hub1 needs DimE > 0. It sits at (-DimF, 0, DimB/2 + DimE) with a quarter-turn about
            ' Y, the same translation EvaluateCablePort1 uses for the cable port.
            If DimE.Value > 0 = True Then
                trans = New Vector(-DimF.Value, 0.0, DimB.Value / 2 + DimE.Value)
                rot = New Vector(0.0, Math.PI / 2, 0.0)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                ' DimF * 2 / 2 equals DimF, so the hub radius is DimF (0.01905 with the defaults)
                ' and its length is DimE.
                geom3d = symbolGeomHelper.CreateCylinder(Me.OccurrenceConnection, DimF.Value * 2 / 2, DimE.Value)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("Hub1") = geom3d
            End If

            If DimH.Value > 0 = True Then
                ' Let w = (DimBHDia + DimBHGap1/2)/2. The Y term -w + DimBHGap1/2 + DimBHDia
                ' simplifies to w, because DimBHGap1/2 + DimBHDia is 2w. With the defaults w =
                ' 0.0210185, so the plate, 2w wide and centred at Y = w, spans Y from 0 to
                ' 0.042037 at Z = (DimE + DimB)/2 = 0.07493.
                trans = New Vector(0.0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2 + DimBHGap1.Value / 2 + DimBHDia.Value, (DimE.Value + DimB.Value) / 2)
                rot = New Vector(0.0, 0.0, Math.PI)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                _posCol = New Collection(Of Position)
                _posCol.Add(New Position(0.0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False))
                _posCol.Add(New Position(0.0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False))
                _posCol.Add(New Position(0.0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, DimE.Value / 2, False))
                _posCol.Add(New Position(0.0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, DimE.Value / 2, False))
                _posCol.Add(New Position(0.0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False))
                geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), DimH.Value, True)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("MountPlate1") = geom3d
            End If

            ' MountPlate2 is 2 × DimBHDia wide in Y and DimE thick in Z, centred at Y =
            ' -DimBHGap1/2 and Z = -DimB/2 - DimE/2, and extruded DimH.
            If DimH.Value > 0 = True Then
                trans = New Vector(0.0, -DimBHGap1.Value / 2, -DimB.Value / 2 - DimE.Value / 2)
                rot = New Vector(0.0, 0.0, Math.PI)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                _posCol = New Collection(Of Position)
                _posCol.Add(New Position(0.0, -(DimBHDia.Value * 2) / 2, -DimE.Value / 2, False))
                _posCol.Add(New Position(0.0, (DimBHDia.Value * 2) / 2, -DimE.Value / 2, False))
                _posCol.Add(New Position(0.0, (DimBHDia.Value * 2) / 2, DimE.Value / 2, False))
                _posCol.Add(New Position(0.0, -(DimBHDia.Value * 2) / 2, DimE.Value / 2, False))
                _posCol.Add(New Position(0.0, -(DimBHDia.Value * 2) / 2, -DimE.Value / 2, False))
                geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), DimH.Value, True)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("MountPlate2") = geom3d
            End If

            'determine whether to draw bolt and nuts
            Dim symbol6 As Boolean
            symbol6 = True
            ' The four nuts share one hexagonal profile. They sit on the cover face X = -(DimG +
            ' 0.01), one at each sign combination of Y = ±0.45 × DimC and Z = ±0.42 × DimB.
            trans = New Vector(-(DimG.Value + 0.01), DimC.Value * 0.45, DimB.Value * 0.42)
            rot = New Vector(0.0, 0.0, Math.PI)
            tf = GetTransformationMatrix(trans, rot)
            tf = symbolMatrix * tf
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            _posCol = New Collection(Of Position)
            ' Every hexagon vertex lies 6/1000 from the centre. The sin 60° term gives the
            ' flat-to-flat half-width in Y (about 0.005196), and ±3/1000 in Z are the side vertex
            ' heights. The nut is extruded 5/1000.
            _posCol.Add(New Position(0.0, 0.0, -6 / 1000))
            _posCol.Add(New Position(0.0, -(Math.Sin(60 * (Math.PI / 180)) * 6 / 1000), -3 / 1000))
            _posCol.Add(New Position(0.0, -(Math.Sin(60 * (Math.PI / 180)) * 6 / 1000), 3 / 1000))
            _posCol.Add(New Position(0.0, 0.0, 6 / 1000))
            _posCol.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * 6 / 1000, 3 / 1000))
            _posCol.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * 6 / 1000, -3 / 1000))
            _posCol.Add(New Position(0.0, 0.0, -6 / 1000))
            geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), 5 / 1000, True)
            geom3d.Transform(tf)
            SimplePhysical.Outputs("Nut1") = geom3d

            Dim symbol7 As Boolean
            symbol7 = True
            trans = New Vector(-(DimG.Value + 0.01), -DimC.Value * 0.45, DimB.Value * 0.42)
            rot = New Vector(0.0, 0.0, Math.PI)
            tf = GetTransformationMatrix(trans, rot)
            tf = symbolMatrix * tf
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            _posCol = New Collection(Of Position)
            _posCol.Add(New Position(0.0, 0.0, -6 / 1000))
            _posCol.Add(New Position(0.0, -(Math.Sin(60 * (Math.PI / 180)) * 6 / 1000), -3 / 1000))
            _posCol.Add(New Position(0.0, -(Math.Sin(60 * (Math.PI / 180)) * 6 / 1000), 3 / 1000))
            _posCol.Add(New Position(0.0, 0.0, 6 / 1000))
            _posCol.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * 6 / 1000, 3 / 1000))
            _posCol.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * 6 / 1000, -3 / 1000))
            _posCol.Add(New Position(0.0, 0.0, -6 / 1000))
            geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), 5 / 1000, True)
            geom3d.Transform(tf)
            SimplePhysical.Outputs("Nut2") = geom3d

            Dim symbol8 As Boolean
            symbol8 = True
            trans = New Vector(-(DimG.Value + 0.01), DimC.Value * 0.45, -DimB.Value * 0.42)
            rot = New Vector(0.0, 0.0, Math.PI)
            tf = GetTransformationMatrix(trans, rot)
            tf = symbolMatrix * tf
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            _posCol = New Collection(Of Position)
            _posCol.Add(New Position(0.0, 0.0, -6 / 1000))
            _posCol.Add(New Position(0.0, -(Math.Sin(60 * (Math.PI / 180)) * 6 / 1000), -3 / 1000))
            _posCol.Add(New Position(0.0, -(Math.Sin(60 * (Math.PI / 180)) * 6 / 1000), 3 / 1000))
            _posCol.Add(New Position(0.0, 0.0, 6 / 1000))
            _posCol.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * 6 / 1000, 3 / 1000))
            _posCol.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * 6 / 1000, -3 / 1000))
            _posCol.Add(New Position(0.0, 0.0, -6 / 1000))
            geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), 5 / 1000, True)
            geom3d.Transform(tf)
            SimplePhysical.Outputs("Nut3") = geom3d

            Dim symbol9 As Boolean
            symbol9 = True
            trans = New Vector(-(DimG.Value + 0.01), -DimC.Value * 0.45, -DimB.Value * 0.42)
            rot = New Vector(0.0, 0.0, Math.PI)
            tf = GetTransformationMatrix(trans, rot)
            tf = symbolMatrix * tf
            symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
            _posCol = New Collection(Of Position)
            _posCol.Add(New Position(0.0, 0.0, -6 / 1000))
            _posCol.Add(New Position(0.0, -(Math.Sin(60 * (Math.PI / 180)) * 6 / 1000), -3 / 1000))
            _posCol.Add(New Position(0.0, -(Math.Sin(60 * (Math.PI / 180)) * 6 / 1000), 3 / 1000))
            _posCol.Add(New Position(0.0, 0.0, 6 / 1000))
            _posCol.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * 6 / 1000, 3 / 1000))
            _posCol.Add(New Position(0.0, Math.Sin(60 * Math.PI / 180) * 6 / 1000, -3 / 1000))
            _posCol.Add(New Position(0.0, 0.0, -6 / 1000))
            geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), 5 / 1000, True)
            geom3d.Transform(tf)
            SimplePhysical.Outputs("Nut4") = geom3d

            'circuit breaker
            If DimD.Value - (DimG.Value + 0.03) > 0 = True Then
                ' Switch1 and Switch2 exist only when DimD - (DimG + 0.03) is positive, which is
                ' also their extrusion length. The profile is a lever from the origin out to Y =
                ' 0.35 × DimC, 0.02 wide near the root and 0.01 at the tip.
                trans = New Vector(-(DimG.Value + 0.03), -DimC.Value * 0.05, 0.0)
                ' The X rotation is Atan(0.125 × DimB / (0.45 × DimC)); with the defaults,
                ' 0.01616075 / 0.0821817 ≈ 0.1967 gives about 0.194 rad. A DimC of zero makes the
                ' double division infinite for positive DimB, and Atan then returns π/2 instead of
                ' failing.
                rot = New Vector(ArcTan(DimB.Value * 0.125 / (DimC.Value * 0.45)), 0.0, Math.PI)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                _posCol = New Collection(Of Position)
                _posCol.Add(New Position(0.0, 0.0, 0.0))
                _posCol.Add(New Position(0.0, 0.005, -0.01))
                _posCol.Add(New Position(0.0, DimC.Value * 0.35, -0.005))
                _posCol.Add(New Position(0.0, DimC.Value * 0.35, 0.005))
                _posCol.Add(New Position(0.0, 0.005, 0.01))
                _posCol.Add(New Position(0.0, 0.0, 0.0))
                geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), DimD.Value - (DimG.Value + 0.03), True)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("Switch1") = geom3d
            End If

            If DimD.Value - (DimG.Value + 0.03) > 0 = True Then
                ' Switch2 repeats Switch1 with the Y offset moved from -0.05 × DimC to +0.45 ×
                ' DimC.
                trans = New Vector(-(DimG.Value + 0.03), DimC.Value * 0.45, 0.0)
                rot = New Vector(ArcTan(DimB.Value * 0.125 / (DimC.Value * 0.45)), 0.0, Math.PI)
                tf = GetTransformationMatrix(trans, rot)
                tf = symbolMatrix * tf
                symbolGeomHelper.SetActiveMatrix(New Matrix4X4())
                _posCol = New Collection(Of Position)
                _posCol.Add(New Position(0.0, 0.0, 0.0))
                _posCol.Add(New Position(0.0, 0.005, -0.01))
                _posCol.Add(New Position(0.0, DimC.Value * 0.35, -0.005))
                _posCol.Add(New Position(0.0, DimC.Value * 0.35, 0.005))
                _posCol.Add(New Position(0.0, 0.005, 0.01))
                _posCol.Add(New Position(0.0, 0.0, 0.0))
                geom3d = New Projection3d(New LineString3d(_posCol), New Vector(1.0, 0.0, 0.0), DimD.Value - (DimG.Value + 0.03), True)
                geom3d.Transform(tf)
                SimplePhysical.Outputs("Switch2") = geom3d
            End If

            '************************
            ' CablePorts
            '************************

            trans = New Vector(0.0, 0.0, 0.0)
            rot = New Vector(0.0, 0.0, 0.0)
            symbolMatrix = GetTransformationMatrix(trans, rot)


            trans = New Vector(0.0, 0.0, 0.0)
            rot = New Vector(0.0, 0.0, 0.0)
            symbolMatrix = GetTransformationMatrix(trans, rot)


            trans = New Vector(0.0, 0.0, 0.0)
            rot = New Vector(0.0, 0.0, 0.0)
            symbolMatrix = GetTransformationMatrix(trans, rot)


            trans = New Vector(0.0, 0.0, 0.0)
            rot = New Vector(0.0, 0.0, 0.0)
            symbolMatrix = GetTransformationMatrix(trans, rot)


            trans = New Vector(0.0, 0.0, 0.0)
            rot = New Vector(0.0, 0.0, 0.0)
            symbolMatrix = GetTransformationMatrix(trans, rot)


            trans = New Vector(0.0, 0.0, 0.0)
            rot = New Vector(0.0, 0.0, 0.0)
            symbolMatrix = GetTransformationMatrix(trans, rot)

        Catch ex As Exception
            ' Throw without an argument rethrows the caught exception with its original stack
            ' trace, so this handler only passes it on.
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Maintains the two assembly outputs, DatumPoint1 first and then CablePort1. _equipment is set
    ''' first because both cable port methods read it.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try

            ' DirectCast throws InvalidCastException when the occurrence is not an Equipment.
            ' _equipment's Part and Matrix are read later by CreateCablePort1 and
            ' EvaluateCablePort1.
            Me._equipment = DirectCast(MyBase.Occurrence, Equipment)

            'DatumPoint1 Output Handling
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' A missing output is created. An existing one is recomputed only while the user
                ' has not taken control of its behavior, so user changes are kept. An output the
                ' user deleted is skipped entirely.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = Me.CreateDatumPoint1()
                ElseIf Me.IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If

                ' Independent deletion is allowed exactly when the user controls the output's
                ' behavior, and this is re-checked on every evaluation.
                DatumPoint1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'CablePort1 Output Handling
            If Me.CablePort1.HasBeenDeletedByUser = False Then
                ' Same create-or-refresh rule as DatumPoint1.
                If Me.CablePort1.Output Is Nothing Then
                    Me.CablePort1.Output = Me.CreateCablePort1()
                ElseIf Me.IsBehaviorControlledByUser(Me.CablePort1.Output) = False Then
                    Me.EvaluateCablePort1(Me.CablePort1.Output)
                End If

                Me.CablePort1.CanDeleteIndependently = Me.IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Runs after both outputs are handled. EvaluateWeightCG has an empty body, so this
            ' call computes no weight or centre of gravity.
            EvaluateWeightCG(MyBase.Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the cable port with the part's number and port index 1, scoped to _equipment. All
    ''' placement is left to EvaluateCablePort1, so creation and later refreshes produce the same
    ''' location.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject

        ' Create a cable port instance scoped to this equipment.
        Dim _cablePort As CablePort = New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        _cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim _bo As BusinessObject = _cablePort

        ' Set the cable port's values.
        Me.EvaluateCablePort1(_bo)

        Return _bo
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)

        Dim _cablePort As CablePort = DirectCast(businessObject, CablePort)
        ' The placement type is set on each evaluation, before the location and normal are
        ' computed from the equipment matrix times the local placement.
        _cablePort.PortConstraint.PortPlacementType = PortPlacementType.PlaceByReferenceGeometry

        ' Same translation as Hub1, so the port sits at the hub's local origin; its Y angle is
        ' -π/2 where Hub1 uses +π/2.
        Dim trans As New Vector(-DimF.Value, 0.0, DimB.Value / 2 + DimE.Value)
        Dim rot As New Vector(0.0, -(Math.PI / 2), 0.0)
        ' Premultiplying by _equipment.Matrix takes the local transform into the equipment's
        ' placement. For rot = (0, -π/2, 0), the half-angle terms give g = √2/2 and d = -√2/2, so
        ' indices 0–2 of the local matrix are (0, 0, 1).
        Dim tf As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(trans, rot), Matrix4X4)

        ' The location is the origin of the combined matrix and the normal is its X axis.
        _cablePort.Location = tf.Origin
        _cablePort.NormalVector = tf.XAxis

    End Sub

    ''' <summary>
    ''' Creates a datum shape named DatumPoint1 in the Structural aspect at the local origin with an
    ''' undefined axis direction. It then applies EvaluateDatumPoint1, so the same positioning code
    ''' runs on creation and on refresh.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim dtLocation As New Position(0.0, 0.0, 0.0)
        Dim dtDatumPoint1 As GenericShape = Me.CreateDatumShape("DatumPoint1", AspectID.Structural, AxisDirection.Undefined, dtLocation, False)

        Dim bo As BusinessObject = dtDatumPoint1

        EvaluateDatumPoint1(bo)

        Return bo
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim _datumPoint1 As GenericShape = DirectCast(businessObject, GenericShape)

        Dim dtLocation As New Position(0.0, 0.0, 0.0)
        ' Places the datum shape at (0, 0, 0) relative to the parent equipment on every
        ' evaluation.
        Me.SetChildPositonRelativeToParent(_datumPoint1, dtLocation)
    End Sub

    ''' <summary>
    ''' Wrapper over Math.Atan returning radians between -π/2 and π/2; only the two switch rotations
    ''' call it.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

    ''' <summary>
    ''' Holds a copy of a PipePortDef's end, flange, liner, size, rating and termination values in
    ''' public fields, filled only by the constructor.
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
        ''' Copies each field from the definition; the NPD value is split into its Size and Units.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take the definition's
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth only when
            ' TerminationClass is 5. For any other class both are 0, while the combined fields are
            ' always copied.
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

End Class
