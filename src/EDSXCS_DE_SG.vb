' Builds the parametric 3D symbol of a piece of equipment from ten catalog dimensions.
' ConstructOutputs fills the physical aspect with solids, and EvaluateAssembly keeps two assembly
' outputs up to date: a datum point and a cable port. Every solid, and the port, is placed by
' GetTransformationMatrix, which turns a translation and three rotation angles in radians into a
' 4x4 matrix; each piece is modelled about the local origin and then moved by that matrix. The
' enclosure reaches from the plane x = 0, where the bolt holes and mount plates sit, toward −X,
' with the cover, front solid, LEDs and nut heads at more negative X and the hub and cable port
' above the +Z face. EvaluateAssembly must assign _equipment before it creates or evaluates the
' cable port, because the port reads the equipment's part and matrix.
Option Strict On
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports Ingr.SP3D.ReferenceData.Middle.Services

''' <summary>
''' Provisioning Feature Units DE SG Switch is  a daily  DANISH  Products Use to lock in a position for maintenance or inspections of the equipment. The switch comes in various lock out (Interlock) sizes and available with Key Lock.
''' </summary>
''' <remarks></remarks>
<CacheOption(CacheOptionType.Cached)> _
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class EDSXCS_DE_SG
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Private Variables"
    ''' <summary>
    ''' Cached by EvaluateAssembly from Occurrence; CreateCablePort1 and EvaluateCablePort1 read its
    ''' part number and matrix, so it is Nothing until EvaluateAssembly has run.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment
#End Region

#Region "Inputs"
    ''' <summary>
    ''' The catalog part takes input index 1; the dimension inputs follow as indices 2 to 11, each
    ''' attribute giving the index, name, description and default value.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart

    ''' <summary>
    ''' Enclosure size along Z: the side and cover rectangles span ±B/2, and the front solid, nut
    ''' heads, LEDs, hub and port are offset by fractions or halves of it.
    ''' </summary>
    <InputDouble(2, "DimB", "B", 0.129286)> _
     Public DimB As InputDouble

    ''' <summary>
    ''' Bolt holes are cylinders of radius DimBHDia / 2, which is 0.004318 with the default.
    ''' </summary>
    <InputDouble(3, "DimBHDia", "Bolt Hole Diameter", 0.008636)> _
     Public DimBHDia As InputDouble

    ''' <summary>
    ''' DimBHGap1 and DimBHGap2 are the Y and Z spacings of the two bolt holes, which sit at (0,
    ''' ±Gap1/2, ±Gap2/2) on opposite corners.
    ''' </summary>
    <InputDouble(4, "DimBHGap1", "Bolt Hole Gap 1", 0.066802)> _
     Public DimBHGap1 As InputDouble

    <InputDouble(5, "DimBHGap2", "Bolt Hole Gap 2", 0.149352)> _
     Public DimBHGap2 As InputDouble

    ''' <summary>
    ''' Enclosure size along Y: the rectangles span ±C/2, the front solid is 0.8·C long, the nut
    ''' heads sit at ±0.4·C and the mount plate widths are C/2 and C/4.
    ''' </summary>
    <InputDouble(6, "DimC", "C", 0.0889)> _
     Public DimC As InputDouble

    ''' <summary>
    ''' Sets the outer reach of LED1, whose origin is at x = −D; both LED lengths derive from D − (G
    ''' + 0.03).
    ''' </summary>
    <InputDouble(7, "DimD", "D", 0.187452)> _
     Public DimD As InputDouble

    ''' <summary>
    ''' Thickness of both mount plates and length of the hub; it also lifts the hub and the port to
    ''' z = B/2 + E.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.020574)> _
     Public DimE As InputDouble

    ''' <summary>
    ''' Used both as the hub radius and as the X offset of the hub and the port.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.01905)> _
     Public DimF As InputDouble

    ''' <summary>
    ''' Enclosure depth toward −X; the cover, front solid and nut heads are placed beyond x = −G.
    ''' </summary>
    <InputDouble(10, "DimG", "G", 0.077724)> _
     Public DimG As InputDouble

    ''' <summary>
    ''' Gates the bolt holes and mount plates and is their length along X.
    ''' </summary>
    <InputDouble(11, "DimH", "H", 0.011938)> _
     Public DimH As InputDouble

#End Region

#Region "Outputs"
    ''' <summary>
    ''' Created and kept at the equipment origin by CreateDatumPoint1 and EvaluateDatumPoint1.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"),
     CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.Dynamic)>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Created by CreateCablePort1 and placed at the hub position by EvaluateCablePort1.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.DynamicAndDemandCreated)>
    Public CablePort1 As AssemblyOutput

#End Region

#Region "Aspects"
    ''' <summary>
    ''' Every solid built in ConstructOutputs is stored in this aspect's Outputs under a fixed name
    ''' such as BoltHole1, Enclosure1 or Nut4.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
#End Region

#Region "Pipe Ports"
#End Region

#Region "Nozzle Ports"
#End Region

    ''' <summary>
    ''' Helper to create the world transformation matrix
    ''' </summary>
    ''' <param name="translation">moves refFrame to the origin of World frame</param>
    ''' <param name="eulerAngles">Euler angles is rotation of refFrame about the x,y, and z axes of the World frame</param>
    ''' <returns>Matrix4X4 transformation matrix</returns>
    ''' <remarks>Local Frame is transformed to World frame by performing rotations of "eulerAngles" about X,Y,Z World frame axes and translation of X,Y,Z to "translation" vector</remarks>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector) As Object
        ' The three rotations are combined into one unit quaternion (x, y, z, w), which needs the
        ' sine and cosine of each angle halved. Angles are in radians, and ConstructOutputs passes
        ' 180·π/180 = π rather than degrees.
        Dim sinY As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosY As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinZ As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosZ As Double = Math.Cos(eulerAngles.Z / 2)
        Dim sinX As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosX As Double = Math.Cos(eulerAngles.X / 2)

        Dim cosYcosZ As Double = cosY * cosZ
        Dim sinYsinZ As Double = sinY * sinZ

        ' Worked example: for rotation (0, 0, π) the halves give sinZ = 1, cosZ = 0, sinX = sinY =
        ' 0 and cosX = cosY = 1, so x = 0, y = 0, z = 1 and w = 0. For (0, 0, 0) the result is w =
        ' 1 and x = y = z = 0.
        Dim x As Double = (sinX * cosYcosZ) - (cosX * sinYsinZ)
        Dim y As Double = (cosX * sinY * cosZ) + (sinX * cosY * sinZ)
        Dim z As Double = (cosX * cosY * sinZ) - (sinX * sinY * cosZ)
        Dim w As Double = (cosX * cosYcosZ) + (sinX * sinYsinZ)

        Dim matrix As New Matrix4X4

        ' Entries 0 to 10 hold the quaternion-to-rotation terms. In the (0, 0, π) example, entry 0
        ' = −1, entry 5 = −1 and entry 10 = 1, so X and Y change sign and Z is kept; zero angles
        ' give the identity rotation.
        matrix.SetIndexValue(0, (w * w) + (x * x) - (y * y) - (z * z))
        matrix.SetIndexValue(1, (2 * x * y) + (2 * w * z))
        matrix.SetIndexValue(2, (2 * x * z) - (2 * w * y))
        ' Entries 3, 7 and 11 stay 0 and entry 15 is 1, so the matrix is a pure rotation plus
        ' translation with no perspective part.
        matrix.SetIndexValue(3, 0)

        matrix.SetIndexValue(4, (2 * x * y) - (2 * w * z))
        matrix.SetIndexValue(5, (w * w) - (x * x) + (y * y) - (z * z))
        matrix.SetIndexValue(6, (2 * y * z) + (2 * w * x))
        matrix.SetIndexValue(7, 0)

        matrix.SetIndexValue(8, (2 * x * z) + (2 * w * y))
        matrix.SetIndexValue(9, (2 * y * z) - (2 * w * x))
        matrix.SetIndexValue(10, (w * w) - (x * x) - (y * y) + (z * z))
        matrix.SetIndexValue(11, 0)

        ' The translation goes in entries 12 to 14 and is applied after the rotation, so a shape
        ' modelled about the local origin is first turned and then moved to this point.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        matrix.SetIndexValue(15, 1)

        ' Returned as Object, so under Option Strict every caller CTypes it back to Matrix4X4.
        Return matrix

    End Function
    ''' <summary>
    ''' Construct the graphic output for the physical aspect.
    ''' </summary>
    ''' <remarks>Use math and definition parameters to calculate dimensions, origin and orientation of the symbol
    ''' Use dimensions, origin, orientation and symbolGeometryHelper object to create symbol
    ''' </remarks>
    Protected Overrides Sub ConstructOutputs()
        ' Each block below follows the same steps: set origin and rotation, build the local
        ' matrix, premultiply it by compositeMatrix, reset the helper's active matrix, build the
        ' shape about the origin, transform it, and store it under its output name.
        Try
            'Positioning coordinate items relative to the equipment coordinate system

            'Set the graphic outputs into the symbol
            Dim geometryHelper As New SymbolGeometryHelper

            'Initialize Equipment Matrix for TransformationMatrix helper
            Dim matrix As New Matrix4X4
            Dim compositeMatrix As New Matrix4X4
            Dim origin As New Vector(0, 0, 0)
            Dim rotation As New Vector(0, 0, 0)
            ' Zero origin and zero rotation give the identity (w = 1), so compositeMatrix * matrix
            ' leaves each part's placement unchanged; giving this matrix another origin or
            ' rotation would move every solid together.
            compositeMatrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)

            ' Reused by every block to hold the current shape between its creation, its Transform
            ' call and its assignment to the aspect.
            Dim outputGeometry As Geometry3d

            'Bolt Holes
            'Hole 1
            If DimH.Value > 0 Then
                ' Hole 1 sits at (0, Gap1/2, Gap2/2), which is (0, 0.033401, 0.074676) with the
                ' defaults; Hole 2 mirrors it through the origin.
                origin = New Vector(0, DimBHGap1.Value / 2, DimBHGap2.Value / 2)
                rotation = New Vector(0, 0, 180.0 * Math.PI / 180.0)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                ' A fresh matrix is made active before each CreateCylinder, so the cylinder is
                ' built in the helper's own frame and only the Transform call below places it.
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The DimH > 0 guard keeps a zero or negative length from ever reaching
                ' CreateCylinder.
                outputGeometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, DimBHDia.Value / 2.0, DimH.Value)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("BoltHole1") = outputGeometry
            End If

            'Hole 2
            If DimH.Value > 0 Then
                origin = New Vector(0, -DimBHGap1.Value / 2, -DimBHGap2.Value / 2)
                rotation = New Vector(0, 0, 180.0 * Math.PI / 180.0)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                outputGeometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, DimBHDia.Value / 2.0, DimH.Value)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("BoltHole2") = outputGeometry
            End If

            'Side Plate
            'Extruded rect
            If DimG.Value > 0 Then
                ' The rectangle lies in the x = 0 plane, C wide in Y and B tall in Z, and is
                ' extruded DimG along +X. The π turn about Z maps +X to −X, so the box spans x
                ' from 0 to −G, which is −0.077724 with the defaults.
                origin = New Vector(0, 0, 0)
                rotation = New Vector(0, 0, 180.0 * Math.PI / 180.0)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim rectPosC1 As New Collection(Of Position)
                rectPosC1.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                rectPosC1.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
                rectPosC1.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
                rectPosC1.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
                ' Repeating the first point closes the line string so the profile is a closed
                ' rectangle.
                rectPosC1.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                outputGeometry = New Projection3d(New LineString3d(rectPosC1), New Vector(1, 0, 0), DimG.Value, True)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("Enclosure1") = outputGeometry
            End If

            'Extruded rect cover
            If True Then
                ' The cover is always built. Its 0.01-thick slab, placed at −G and turned to −X,
                ' covers x from −G to −G − 0.01; with DimG = 0 it sits right at the origin.
                origin = New Vector(-DimG.Value, 0, 0)
                rotation = New Vector(0, 0, 180.0 * Math.PI / 180.0)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim rectPosC1 As New Collection(Of Position)
                rectPosC1.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                rectPosC1.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
                rectPosC1.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
                rectPosC1.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
                rectPosC1.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                outputGeometry = New Projection3d(New LineString3d(rectPosC1), New Vector(1, 0, 0), 0.01, True)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("EnclosureCover1") = outputGeometry
            End If

            'Extruded Solid2
            If DimC.Value * 0.8 > 0 Then
                ' The trapezoid profile in the x = 0 plane is 0.02 deep in Y, 0.7·B wide at its
                ' base and 0.5·B at its top, and is extruded 0.8·C along +X. The π/2 turn about Z
                ' maps +X to +Y and +Y to −X, so the solid runs from y = −0.4·C to +0.4·C
                ' (±0.03556 with the defaults), and its 0.02 depth stands out in −X from the cover
                ' face at −G − 0.01.
                origin = New Vector(-DimG.Value - 0.01, -DimC.Value * 0.4, 0)
                rotation = New Vector(0, 0, Math.PI / 2)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim rectPosC1 As New Collection(Of Position)
                rectPosC1.Add(New Position(0, 0, -DimB.Value * 0.35))
                rectPosC1.Add(New Position(0, 0.02, -DimB.Value * 0.25))
                rectPosC1.Add(New Position(0, 0.02, DimB.Value * 0.25))
                rectPosC1.Add(New Position(0, 0, DimB.Value * 0.35))
                rectPosC1.Add(New Position(0, 0, -DimB.Value * 0.35))
                outputGeometry = New Projection3d(New LineString3d(rectPosC1), New Vector(1, 0, 0), DimC.Value * 0.8, True)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("ExtrudedSolid2") = outputGeometry
            End If

            'Input pipe
            'Hub 1
            If DimE.Value > 0 Then
                ' The hub is a cylinder of radius DimF (DimF·2/2) and length DimE at (−F, 0, B/2 +
                ' E), which gives radius 0.01905 at (−0.01905, 0, 0.085217) with the defaults. It
                ' is turned +π/2 about Y, whereas the cable port at the same point uses −π/2.
                origin = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
                rotation = New Vector(0, Math.PI / 2, 0)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                outputGeometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, (DimF.Value * 2 / 2), DimE.Value)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("Hub1") = outputGeometry
            End If

            'LEDs
            'LED 1
            If DimD.Value - (DimG.Value + 0.03) > 0 Then
                origin = New Vector(-DimD.Value, 0, DimB.Value * 0.13)
                rotation = New Vector(0, 0, 0)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                outputGeometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, 0.025 / 2, DimD.Value - (DimG.Value + 0.03))
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("LED1") = outputGeometry
            End If

            'LED 2
            If (DimD.Value - (DimG.Value + 0.03)) / 2 > 0 Then
                origin = New Vector(-(DimG.Value + 0.03), 0, -DimB.Value * 0.13)
                rotation = New Vector(0, 0, Math.PI)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                outputGeometry = geometryHelper.CreateCylinder(Me.OccurrenceConnection, 0.025 / 2, (DimD.Value - (DimG.Value + 0.03)) / 2)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("LED2") = outputGeometry
            End If

            'Top Brackets
            If DimH.Value > 0 Then
                ' The profile is C/2 wide in Y and E thick in Z, extruded DimH and turned to −X.
                ' Centred at y = C/4 and z = (E + B)/2, the plate spans y from 0 to C/2 and z from
                ' B/2 to B/2 + E, so it lies directly on the enclosure's +Z face.
                origin = New Vector(0, DimC.Value / 4, (DimE.Value + DimB.Value) / 2)
                rotation = New Vector(0, 0, 180.0 * Math.PI / 180.0)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim rectPosC2 As New Collection(Of Position)
                rectPosC2.Add(New Position(0, -(DimC.Value / 2) / 2, -DimE.Value / 2, False))
                rectPosC2.Add(New Position(0, (DimC.Value / 2) / 2, -DimE.Value / 2, False))
                rectPosC2.Add(New Position(0, (DimC.Value / 2) / 2, DimE.Value / 2, False))
                rectPosC2.Add(New Position(0, -(DimC.Value / 2) / 2, DimE.Value / 2, False))
                rectPosC2.Add(New Position(0, -(DimC.Value / 2) / 2, -DimE.Value / 2, False))
                outputGeometry = New Projection3d(New LineString3d(rectPosC2), New Vector(1, 0, 0), DimH.Value, True)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("MountPlate1") = outputGeometry
            End If

            If DimH.Value > 0 Then
                ' This plate is C/4 wide and centred at y = −C/2 + C/8 = −3C/8, so it spans y from
                ' −C/2 to −C/4. At z = −B/2 − E/2 it lies against the −Z face, and it shares the
                ' DimH guard and length with the first plate.
                origin = New Vector(0, -DimC.Value / 2 + (DimC.Value / 8), -DimB.Value / 2 - (DimE.Value / 2))
                rotation = New Vector(0, 0, 180.0 * Math.PI / 180.0)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim rectPosC3 As New Collection(Of Position)
                rectPosC3.Add(New Position(0, -(DimC.Value / 4) / 2, -DimE.Value / 2, False))
                rectPosC3.Add(New Position(0, (DimC.Value / 4) / 2, -DimE.Value / 2, False))
                rectPosC3.Add(New Position(0, (DimC.Value / 4) / 2, DimE.Value / 2, False))
                rectPosC3.Add(New Position(0, -(DimC.Value / 4) / 2, DimE.Value / 2, False))
                rectPosC3.Add(New Position(0, -(DimC.Value / 4) / 2, -DimE.Value / 2, False))
                outputGeometry = New Projection3d(New LineString3d(rectPosC3), New Vector(1, 0, 0), DimH.Value, True)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("MountPlate2") = outputGeometry
            End If

            'Side Nuts and bolts
            'Head 1
            If True Then
                ' Each head is a hexagon whose corners are 0.006 from its centre (flat to flat
                ' 2·sin60°·0.006 ≈ 0.0104), extruded 0.005 and turned π about Z so it stands out
                ' in −X from the cover face at −(G + 0.01). The four heads sit at (±0.4·C,
                ' ±0.42·B), which is y = ±0.03556 and z = ±0.05430 with the defaults.
                origin = New Vector(-(DimG.Value + 0.01), (DimC.Value * 0.4), DimB.Value * 0.42)
                rotation = New Vector(0, 0, Math.PI)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim rectPosC3 As New Collection(Of Position)
                rectPosC3.Add(New Position(0, 0, -0.006))
                ' sin60°·0.006 ≈ 0.005196 together with z = ±0.003 puts these corners at the same
                ' 0.006 radius as the points on the Z axis, so the hexagon is regular.
                rectPosC3.Add(New Position(0, (-Math.Sin(60 * Math.PI / 180) * 0.006), -0.003))
                rectPosC3.Add(New Position(0, (-Math.Sin(60 * Math.PI / 180) * 0.006), 0.003))
                rectPosC3.Add(New Position(0, 0, 0.006))
                rectPosC3.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * 0.006), 0.003))
                rectPosC3.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * 0.006), -0.003))
                rectPosC3.Add(New Position(0, 0, -0.006))
                outputGeometry = New Projection3d(New LineString3d(rectPosC3), New Vector(1, 0, 0), 0.005, True)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("Nut1") = outputGeometry
            End If

            'Head 2
            If True Then
                origin = New Vector(-(DimG.Value + 0.01), (-DimC.Value * 0.4), DimB.Value * 0.42)
                rotation = New Vector(0, 0, Math.PI)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim rectPosC3 As New Collection(Of Position)
                rectPosC3.Add(New Position(0, 0, -0.006))
                rectPosC3.Add(New Position(0, (-Math.Sin(60 * Math.PI / 180) * 0.006), -0.003))
                rectPosC3.Add(New Position(0, (-Math.Sin(60 * Math.PI / 180) * 0.006), 0.003))
                rectPosC3.Add(New Position(0, 0, 0.006))
                rectPosC3.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * 0.006), 0.003))
                rectPosC3.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * 0.006), -0.003))
                rectPosC3.Add(New Position(0, 0, -0.006))
                outputGeometry = New Projection3d(New LineString3d(rectPosC3), New Vector(1, 0, 0), 0.005, True)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("Nut2") = outputGeometry
            End If

            'Head 3
            If True Then
                origin = New Vector(-(DimG.Value + 0.01), (DimC.Value * 0.4), -DimB.Value * 0.42)
                rotation = New Vector(0, 0, Math.PI)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim rectPosC3 As New Collection(Of Position)
                rectPosC3.Add(New Position(0, 0, -0.006))
                rectPosC3.Add(New Position(0, (-Math.Sin(60 * Math.PI / 180) * 0.006), -0.003))
                rectPosC3.Add(New Position(0, (-Math.Sin(60 * Math.PI / 180) * 0.006), 0.003))
                rectPosC3.Add(New Position(0, 0, 0.006))
                rectPosC3.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * 0.006), 0.003))
                rectPosC3.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * 0.006), -0.003))
                rectPosC3.Add(New Position(0, 0, -0.006))
                outputGeometry = New Projection3d(New LineString3d(rectPosC3), New Vector(1, 0, 0), 0.005, True)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("Nut3") = outputGeometry
            End If

            'Head 4
            If True Then
                origin = New Vector(-(DimG.Value + 0.01), (-DimC.Value * 0.4), -DimB.Value * 0.42)
                rotation = New Vector(0, 0, Math.PI)
                matrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
                matrix = compositeMatrix * matrix
                geometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim rectPosC3 As New Collection(Of Position)
                rectPosC3.Add(New Position(0, 0, -0.006))
                rectPosC3.Add(New Position(0, (-Math.Sin(60 * Math.PI / 180) * 0.006), -0.003))
                rectPosC3.Add(New Position(0, (-Math.Sin(60 * Math.PI / 180) * 0.006), 0.003))
                rectPosC3.Add(New Position(0, 0, 0.006))
                rectPosC3.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * 0.006), 0.003))
                rectPosC3.Add(New Position(0, (Math.Sin(60 * Math.PI / 180) * 0.006), -0.003))
                rectPosC3.Add(New Position(0, 0, -0.006))
                outputGeometry = New Projection3d(New LineString3d(rectPosC3), New Vector(1, 0, 0), 0.005, True)
                outputGeometry.Transform(matrix)
                SimplePhysical.Outputs("Nut4") = outputGeometry
            End If

            'Note: PipeComponents e.g. Flange, Nozzle, Pipe Bend, Tee, Reducer etc., should be created only from Nozzle collection.
            'PipeComponent is created in the Operation methods of the catalog assembly.


            'Note: PipeComponents e.g. Flange, Nozzle, Pipe Bend, Tee, Reducer etc., should be created only from Nozzle collection.
            'PipeComponent is created in the Operation methods of the catalog assembly.
            origin = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            compositeMatrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
            origin = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            compositeMatrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
            origin = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            compositeMatrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
            origin = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            compositeMatrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
            origin = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            compositeMatrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
            origin = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            compositeMatrix = CType(GetTransformationMatrix(origin, rotation), Matrix4X4)

        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace, so any
            ' failure reaches the caller unchanged.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' EvaluateAssembly will check existing outputs and call appropriate create or evaluate functions.
    ''' </summary>
    ''' <remarks>
    ''' This method will first check if output has been deleted by user
    ''' If not then it will check if output is null, and create it or evaluate it appropriately 
    ''' Also this method sets only those outputs dynamic which have been created as dynamic and constructscontrol points
    ''' </remarks>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must run first: CreateCablePort1 and EvaluateCablePort1 read _equipment, and it
            ' would still be Nothing on the first evaluation if this assignment came after them.
            _equipment = CType(Occurrence, Ingr.SP3D.Equipment.Middle.Equipment)

            ' Evaluate each output's  when first created / posted to model or when any of input values changes
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' CanDeleteIndependently follows user control, so the output can be deleted on its
                ' own only once the user controls it.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' Called on every evaluation; its body is empty, so this class sets no weight or
            ' centre of gravity.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' This method handles creation of the cable port
    ''' </summary>
    ''' <returns>BusinessObject which is actually a CablePort</returns>
    ''' <remarks></remarks>
    Private Function CreateCablePort1() As BusinessObject
        ' The port is built with the equipment part's number, port index 1 and the equipment cast
        ' to ISystem as its parent system.
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, CType(_equipment, ISystem), False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim portObject As BusinessObject = cablePort
        ' Evaluated at once so the new port already has its location and normal when it is stored
        ' in CablePort1.Output.
        EvaluateCablePort1(portObject)

        Return portObject
    End Function
#Region "Nozzle Evaluation section "
    ''' <summary>
    ''' This method handles cable port evaluation
    ''' </summary>
    ''' <param name="businessObject">Cable port to be evaluated</param>
    ''' <remarks></remarks>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        'Port is specified by its origin and rotation
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.PortPlacementDistribution


        ' The same point as the hub, (−F, 0, B/2 + E), so the port sits where the hub solid is
        ' placed.
        Dim origin As New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
        ' A −π/2 turn about Y gives y = −√2/2 and w = √2/2, so entries 0 to 2 become (0, 0, 1):
        ' the local X axis turns to +Z and the port normal points away from the enclosure's +Z
        ' face before the equipment matrix is applied.
        Dim rotation As New Vector(0, -Math.PI / 2, 0)
        ' The equipment matrix is on the left, so the local placement is carried into the
        ' equipment's position and orientation in the model, and it follows the equipment whenever
        ' it moves.
        Dim m As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, rotation), Matrix4X4)
        ' The location comes from the combined matrix's origin and the normal from its X axis.
        cablePort.Location = m.Origin
        cablePort.NormalVector = m.XAxis

    End Sub
#End Region


#Region "DatumPoint1 Creation and Evaluate sections"

    ''' <summary>  
    ''' This method handles Datum Point creation  
    ''' </summary>  
    ''' <returns></returns>  
    Private Function CreateDatumPoint1() As BusinessObject
        Dim absLocation As New Position(0, 0, 0)
        ' The datum shape is created at the absolute origin in the reference-geometry aspect with
        ' the default axis direction.
        Dim datumPointShape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.Default, absLocation, False)

        Dim datumObject As BusinessObject = datumPointShape
        ' Evaluated at once so the new shape is already positioned relative to the equipment when
        ' it is returned.
        EvaluateDatumPoint1(datumObject)

        Return datumObject
    End Function

    ''' <summary>
    ''' This method handles datum point evaluation
    ''' </summary>
    ''' <param name="businessObject">DatumPoint having to be evaluated</param>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPointShape As GenericShape = CType(businessObject, GenericShape)
        Dim relLocation As New Position(0, 0, 0)
        ' A relative offset of (0, 0, 0) keeps the datum point on the equipment's own origin each
        ' time the assembly is evaluated.
        SetChildPositonRelativeToParent(datumPointShape, relLocation)
    End Sub
#End Region

#Region "ICustomWeightCg Members"

    ''' <summary>
    ''' Returns Math.Atan of the value, an angle in radians between −π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG; the body is empty, so no weight or centre of gravity is computed
    ''' here.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region

#Region "Pipe Ports"
    ''' <summary>
    ''' Holds a flat copy of a PipePortDef's properties; each value is read once, in the
    ''' constructor.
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

        ''' <summary>
        ''' Copies each PipePortDef property into the field of the same name; NPD is split into its
        ''' size and its unit string.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take the definition's values only when
            ' TerminationClass is 5 and are 0 for any other class, while the combined
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth fields are always
            ' copied.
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
#End Region

End Class
