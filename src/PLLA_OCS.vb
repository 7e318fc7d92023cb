' Builds a parametric light-fixture assembly: a body stack, end outlets, two sets of brackets with
' plates, nuts and bolts, one datum point and three cable ports, all sized from fourteen catalog
' inputs in metres and radians. ConstructOutputs draws each solid as a small closed profile in a
' local YZ plane, extrudes or revolves it, and moves it into place with chained matrices from
' GetTransformationMatrix. EvaluateAssembly creates or re-places the datum and ports, storing the
' occurrence in _equipment first because the port methods read its part number and matrix. The
' port positions repeat the frame offsets used by ConstructOutputs, so a change to those offsets
' has to be made in both places.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Provides a definition of a custom assembly for Light, Low Profile with Clean Room End-wall Mount & Ceiling Mount.
''' </summary>
<CacheOption(CacheOptionType.NonCached), VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
Public Class PLLA_OCS
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

#Region "Instance Fields"
    ''' The equipment
    Private _equipment As Equipment
#End Region

#Region "Inputs"
    ''' <summary>
    ''' Defines the input for the catalog part of the equipment.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Defines the body mounting gap distance (parallel to the wall).
    ''' </summary>
    <InputDouble(2, "DimBMGap1", "Body Mount Gap 1", 0.0508)> _
    Public DimBMGap1 As InputDouble
    ''' <summary>
    ''' Defines the body mounting gap distance (perpendicular to the wall).
    ''' </summary>
    <InputDouble(3, "DimBMGap2", "Body Mount Gap 2", 0.52705)> _
    Public DimBMGap2 As InputDouble
    ''' <summary>
    ''' Defines the bracket mount gap distance.
    ''' </summary>
    <InputDouble(4, "DimBracketMtGap", "Bracket Mount Gap", 0.07112)> _
    Public DimBracketMtGap As InputDouble
    ''' <summary>
    ''' Defines the thickness of fixture brackets (if applicable).
    ''' </summary>
    <InputDouble(5, "DimBracketThk", "Bracket Thickness", 0.00508)> _
    Public DimBracketThk As InputDouble
    ''' <summary>
    ''' Defines the ceiling mount gap distance.
    ''' </summary>
    <InputDouble(6, "DimCMGap", "Ceiling Mount Gap", 0.66929)> _
    Public DimCMGap As InputDouble
    ''' <summary>
    ''' Defines the ceiling mount height.
    ''' </summary>
    <InputDouble(7, "DimCMHeight", "Ceiling Mount Height", 0.166878)> _
    Public DimCMHeight As InputDouble
    ''' <summary>
    ''' Defines the height of the conduit ports and fixture.
    ''' </summary>
    <InputDouble(8, "DimCPHeight", "Conduit Port Height", 0.08382)> _
    Public DimCPHeight As InputDouble
    ''' <summary>
    ''' Defines the height of the symbol.
    ''' </summary>
    <InputDouble(9, "DimHeight", "Height", 0.112268)> _
    Public DimHeight As InputDouble
    ''' <summary>
    ''' Defines the LED length.
    ''' </summary>
    <InputDouble(10, "DimLEDLength", "LED Length", 0.6096)> _
    Public DimLEDLength As InputDouble
    ''' <summary>
    ''' Defines the LED width.
    ''' </summary>
    <InputDouble(11, "DimLEDWidth", "LED Width", 0.150622)> _
    Public DimLEDWidth As InputDouble
    ''' <summary>
    ''' Defines the length of the symbol.
    ''' </summary>
    <InputDouble(12, "DimLength", "Length", 0.658876)> _
    Public DimLength As InputDouble
    ''' <summary>
    ''' Defines the swivel angle of the fixture.
    ''' </summary>
    <InputDouble(13, "DimSwivelAngle", "Swivel Angle", 0)> _
    Public DimSwivelAngle As InputDouble
    ''' <summary>
    ''' Defines the width of the symbol.
    ''' </summary>
    <InputDouble(14, "DimWidth", "Width", 0.17526)> _
    Public DimWidth As InputDouble

#End Region

#Region "Outputs"
    ''' <summary>
    ''' Defines the centerline datum output.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.NotSet)> _
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Defines (Outlet 1) cable conduit port output.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort1 As AssemblyOutput
    ''' <summary>
    ''' Defines (Outlet 2) cable conduit port output.
    ''' </summary>
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort2 As AssemblyOutput
    ''' <summary>
    ''' Defines (Outlet 3) cable conduit port output.
    ''' </summary>
    <AssemblyOutput(4, "CablePort3")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ReadOnly)> _
    Public CablePort3 As AssemblyOutput
#End Region

#Region "Aspects"
    ''' <summary>
    ''' Defines the definition of the physical aspect (simple physical).
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

#End Region

#Region "Methods"
    ''' <summary>
    ''' Get transformation matrix that specifies the scale, rotation and translation from X, Y and Z Euler angles.
    ''' </summary>
    ''' <param name="translation">A vector specifying the translation.</param>
    ''' <param name="eulerAngles">A vector specifying the Euler angles.</param>
    ''' <returns>A transformation matrix based on translation and Euler angles.</returns>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' Builds the matrix through a unit quaternion. The half-angle sines and cosines of the Y,
        ' Z and X angles are combined into (x, y, z, w), and the standard quaternion-to-rotation
        ' formula then fills the matrix. The rotation order is fixed by these products, not by the
        ' order of the vector's fields, so swapping components of eulerAngles changes the result.
        ' The function declares no return type, so it returns Object: callers either assign it to
        ' a Matrix4X4 or convert it with CType.
        Dim s1 As Double = Math.Sin(eulerAngles.Y / 2)
        Dim c1 As Double = Math.Cos(eulerAngles.Y / 2)
        Dim s2 As Double = Math.Sin(eulerAngles.Z / 2)
        Dim c2 As Double = Math.Cos(eulerAngles.Z / 2)
        Dim s3 As Double = Math.Sin(eulerAngles.X / 2)
        Dim c3 As Double = Math.Cos(eulerAngles.X / 2)
        ' c1c2 and s1s2 are each used by both x and w, so they are worked out once.
        Dim c1c2 As Double = c1 * c2
        Dim s1s2 As Double = s1 * s2
        ' Worked example: eulerAngles (0, 0, π) gives s2 = 1 and c2 = 0, with s1 = s3 = 0. That
        ' yields x = y = w = 0 and z = 1, a half-turn about Z. The matrix then sends X to -X and Y
        ' to -Y, and this is how the left-side brackets and port 2 are mirrored from the
        ' right-side geometry.
        Dim x As Double = s3 * c1c2 - c3 * s1s2
        Dim y As Double = c3 * s1 * c2 + s3 * c1 * s2
        Dim z As Double = c3 * c1 * s2 - s3 * s1 * c2
        Dim w As Double = c3 * c1c2 + s3 * s1s2
        ' Indices 0–2, 4–6 and 8–10 receive where the local X, Y and Z axes end up after rotation.
        ' Indices 3, 7 and 11 are zero, and 12–14 carry the translation. The port code reads
        ' matrix.XAxis as the port normal, so the first three values decide which way a port
        ' faces.
        Dim matrix As New Ingr.SP3D.Common.Middle.Matrix4X4()
        ' Example: X angle π/2 with the others zero gives x = w = √½ and y = z = 0. The entries
        ' become 0 = 1, 5 = 0, 6 = 1, 9 = -1 and 10 = 0, so Y is carried to +Z and Z to -Y, a
        ' quarter turn about X.
        matrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        matrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        ' Example: Y angle -π/2 gives y = -√½ and w = √½, so entry 2 is 1 and entry 8 is -1: local
        ' X turns into +Z. Profiles extruded along local X therefore rise with -π/2 and drop with
        ' +π/2, which the plate, nut and body blocks use to pick the extrusion direction.
        matrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        matrix.SetIndexValue(3, 0.0)
        matrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        matrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        matrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        matrix.SetIndexValue(7, 0.0)
        matrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        matrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        matrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        matrix.SetIndexValue(11, 0.0)
        ' The translation is written straight in and is not rotated, so the origin argument is
        ' measured in the parent frame, not in the rotated frame.
        matrix.SetIndexValue(12, translation.X)
        matrix.SetIndexValue(13, translation.Y)
        matrix.SetIndexValue(14, translation.Z)
        ' The bottom-right 1 with zeros at 3, 7 and 11 keeps the matrix affine, so composing these
        ' matrices never introduces scaling or projection.
        matrix.SetIndexValue(15, 1.0)
        Return matrix
    End Function

    ''' <summary>
    ''' Construct all graphic outputs for this assembly.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        ' Builds every solid of the simple physical aspect, each stored under a fixed output name.
        ' The steps repeat per piece: fill a closed point list, make a Projection3d extruded along
        ' local +X or a Revolution3d about local Z, then call Transform with a product of frame
        ' matrices before storing it. Blocks guarded by DimBracketThk > 0 are skipped when the
        ' thickness is zero or negative. The If True blocks always run and serve only to give
        ' their locals, such as symbolMatrix, a separate scope.
        Try

            ' Instantiate geometry helper
            Dim geomHelper As New SymbolGeometryHelper()

            ' Get Transformation Matrix and Parameters
            Dim origin As Vector
            ' origin and orientation are scratch values reused for every frame.
            ' GetTransformationMatrix reads them at call time, so reassigning them later leaves
            ' matrices already built unchanged.
            Dim orientation As Vector

            ' CeilingMount Matrix Variables
            ' Symbol Matrix
            Dim ceilingMountSymbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

            ' Center Matrix (Right)
            Dim center1Matrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

            ' Center Matrix (Left)
            Dim center2Matrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

            ' Conduit
            Dim conduit1Matrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

            ' Cable Port Matrix (Right)
            Dim cablePortRBMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

            ' Cable Port Matrix (Left)
            Dim cablePortRFMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

            ' Mount frame: dropped by half of (mount height - body height) and swivelled about X
            ' by DimSwivelAngle in radians. With the defaults, (0.166878 - 0.112268) / 2 =
            ' 0.027305, so the frame sits at z = -0.027305. Every bracket-side and body piece is
            ' multiplied by this matrix last, so all of them turn with the swivel.
            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(DimSwivelAngle.Value, 0.0, 0.0)
            ' The Object result is narrowed to Matrix4X4 on assignment; the ceiling-side block
            ' pieces further on never use this frame and so do not swivel.
            ceilingMountSymbolMatrix = GetTransformationMatrix(origin, orientation)

            ' Right bracket frame: x = DimCMGap/2 - DimBracketMtGap, with defaults 0.334645 -
            ' 0.07112 = 0.263525. Its z repeats the mount drop, so once the mount frame is applied
            ' the bracket parts reach z = -0.05461, which is -(DimCMHeight - DimHeight), at zero
            ' swivel.
            origin = New Vector(DimCMGap.Value / 2 - DimBracketMtGap.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, 0.0)
            ' center1Matrix is shared by the four right-bracket pieces that follow; changing it
            ' moves them together.
            center1Matrix = GetTransformationMatrix(origin, orientation)

            ' Ceiling Mount, Right Side
            ' Create Chamfered Plate
            If (DimBracketThk.Value > 0) Then
                ' Chamfered plate offset within the bracket frame: x = DimBracketMtGap/2 -
                ' DimBracketThk = 0.03556 - 0.00508 = 0.03048, and z = DimBracketMtGap/4 =
                ' 0.01778. The guard also keeps a zero-depth extrusion from being built.
                Dim symbolOrigin As New Vector(DimBracketMtGap.Value * 0.5 - DimBracketThk.Value, 0.0, DimBracketMtGap.Value * 0.25)
                Dim symbolOrientation As New Vector(0.0, 0.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                ' The local placement is first composed with the right bracket frame and then with
                ' the swivelled mount frame. Matrix products do not commute, so swapping the
                ' operands would move or misturn the part.
                symbolMatrix = center1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                ' Resets the helper's active matrix to a freshly constructed one so shapes the
                ' helper makes do not carry a placement from an earlier piece. The profile here is
                ' built directly, so its placement comes only from Transform.
                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Trapezoid in the local YZ plane. The base spans ±0.8×DimBMGap1 (±0.04064) at z =
                ' 0, and the top spans ±0.2×DimBMGap1 (±0.01016) at z = 0.6×(DimCMHeight -
                ' DimHeight) = 0.032766. The fifth point repeats the first to close the outline.
                Dim chamPlateList As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' First Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.8, 0.0))
                ' Second Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBMGap1.Value * 0.8, 0.0))
                ' Third Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBMGap1.Value * 0.2, ((DimCMHeight.Value - DimHeight.Value) * 0.6)))
                ' Fourth Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.2, ((DimCMHeight.Value - DimHeight.Value) * 0.6)))
                ' Fifth Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.8, 0.0))

                Dim chamPlateGeometry As Projection3d
                ' The closed outline is extruded along local +X by DimBracketThk (default
                ' 0.00508), so the plate's thickness follows that input.
                chamPlateGeometry = New Projection3d(New LineString3d(chamPlateList), New Vector(1.0, 0.0, 0.0), DimBracketThk.Value, True)
                ' Transform changes the solid in place, so it must come before the solid is stored
                ' as an output.
                chamPlateGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("BracketChamPlateA") = chamPlateGeometry
            End If

            ' Ceiling Mount, Right Side, Front View
            If True Then
                ' Curved plate offset: x = DimBracketMtGap/4 = 0.01778 and z = DimBracketThk/2.
                ' The π/2 turn about X carries local Z onto -Y, so the bend axis runs along the
                ' frame's Y direction.
                Dim symbolOrigin As New Vector(DimBracketMtGap.Value * 0.25, 0.0, DimBracketThk.Value / 2.0)
                Dim symbolOrientation As New Vector(Math.PI / 2.0, 0.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                ' Create Curved Plate 
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = center1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' Rectangle profile: y spans ±DimBracketThk/2 (±0.00254) and z spans
                ' ±0.8×DimBMGap1 (±0.04064); the fifth point closes it.
                Dim quartercylinderFront As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                quartercylinderFront.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.6) / 2))
                quartercylinderFront.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, (DimBMGap1.Value * 1.6) / 2))
                quartercylinderFront.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBracketThk.Value / 2, (DimBMGap1.Value * 1.6) / 2))
                quartercylinderFront.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.6) / 2))
                quartercylinderFront.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.6) / 2))
                Dim curvedPlateGeometry As Revolution3d
                ' Revolved a quarter turn about a Z-parallel axis through y = DimBracketMtGap/4 -
                ' DimBracketThk/2 = 0.01524. The profile edges lie 0.0127 and 0.01778 from that
                ' axis, giving a quarter-round shell with those inner and outer radii and 0.08128
                ' long. It stays a shell only while DimBracketThk is less than DimBracketMtGap/4.
                curvedPlateGeometry = New Revolution3d(New LineString3d(quartercylinderFront),
                                            New Vector(0.0, 0.0, 1.0),
                                            New Position(0.0, DimBracketMtGap.Value * 0.25 - DimBracketThk.Value / 2, 0.0),
                                            Math.PI / 2.0, True)
                curvedPlateGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("BracketCurvePlateA") = curvedPlateGeometry
            End If

            ' Ceiling Mount, Right Side, Side View
            ' Create Top Plate Right
            If (DimBracketThk.Value > 0) Then
                ' Top plate at the bracket frame origin. The -π/2 turn about Y sends the local X
                ' extrusion to +Z, so the plate rises DimBracketThk from the origin and its local
                ' Z extent is laid along -X.
                Dim symbolOrigin As New Vector(0.0, 0.0, 0.0)
                Dim symbolOrientation As New Vector(0.0, -Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                ' Create Top Plate
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = center1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Rectangle of ±0.8×DimBMGap1 (±0.04064) by ±DimBracketMtGap/4 (±0.01778). The
                ' fourth constructor argument False is passed the same way for every point of this
                ' outline.
                Dim topPlateList As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' First Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.6) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))
                ' Second Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.6) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))
                ' Third Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.6) / 2, (DimBracketMtGap.Value * 0.5) / 2, False))
                ' Fourth Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.6) / 2, (DimBracketMtGap.Value * 0.5) / 2, False))
                ' Fifth Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.6) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))

                Dim topPlateGeometry As Projection3d
                topPlateGeometry = New Projection3d(New LineString3d(topPlateList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                topPlateGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("BracketPlateA") = topPlateGeometry
            End If

            ' Ceiling Mount, Right Side
            If True Then
                ' Nut at y = +DimBMGap1/2 = 0.0254, raised by DimBracketThk so it starts at the
                ' plate's top face. The -π/2 turn about Y extrudes it upward by the fixed 0.005.
                Dim symbolOrigin As New Vector(0.0, DimBMGap1.Value / 2, DimBracketThk.Value)
                Dim symbolOrientation As New Vector(0.0, -Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                ' Silicon Bronze Nut 
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = center1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim nutGeometryAA As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' Regular hexagon with circumradius 0.008: vertices at (0, ±0.008) and (±sin
                ' 60°×0.008 = ±0.006928, ±0.004). The seventh point repeats the first. The 0.008
                ' and 0.005 sizes are fixed and do not follow any input.
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.008))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
                Dim nutGeometryA1 As Projection3d
                nutGeometryA1 = New Projection3d(New LineString3d(nutGeometryAA), New Vector(1.0, 0.0, 0.0), 0.005, True)
                nutGeometryA1.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("NutA1") = nutGeometryA1
            End If

            ' Ceiling Mount, Right Side
            If True Then
                ' Mirror of the previous nut at y = -0.0254, using the same hexagon and the same
                ' frames.
                Dim symbolOrigin As New Vector(0.0, -DimBMGap1.Value / 2, DimBracketThk.Value)
                Dim symbolOrientation As New Vector(0.0, -Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                ' Silicon Bronze Nut 
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = center1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim nutGeometryBB As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.008))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
                Dim nutGeometryA2 As Projection3d
                nutGeometryA2 = New Projection3d(New LineString3d(nutGeometryBB), New Vector(1.0, 0.0, 0.0), 0.005, True)
                nutGeometryA2.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("NutA2") = nutGeometryA2
            End If


            ' Ceiling Mount, Left Side
            origin = New Vector(-(DimCMGap.Value / 2 - DimBracketMtGap.Value), 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            ' Left bracket frame: the same x magnitude negated (-0.263525) and a half-turn about
            ' Z. Because the bracket profiles are symmetric in y, the half-turn acts as a mirror,
            ' so the left pieces reuse the right side's local coordinates unchanged.
            orientation = New Vector(0.0, 0.0, Math.PI)
            center2Matrix = GetTransformationMatrix(origin, orientation)

            ' Create Chamfered Plate
            If (DimBracketThk.Value > 0) Then
                ' Same local geometry as BracketChamPlateA; only center2Matrix differs. A change
                ' to one side's profile needs the same change on the other to keep the brackets
                ' matching.
                Dim symbolOrigin As New Vector(DimBracketMtGap.Value * 0.5 - DimBracketThk.Value, 0.0, DimBracketMtGap.Value * 0.25)
                Dim symbolOrientation As New Vector(0.0, 0.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                ' Composition order matches the right side: local placement, then the left bracket
                ' frame, then the swivelled mount frame.
                symbolMatrix = center2Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                Dim chamPlateList As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' First Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.8, 0.0))
                ' Second Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBMGap1.Value * 0.8, 0.0))
                ' Third Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBMGap1.Value * 0.2, ((DimCMHeight.Value - DimHeight.Value) * 0.6)))
                ' Fourth Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.2, ((DimCMHeight.Value - DimHeight.Value) * 0.6)))
                ' Fifth Position
                chamPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.8, 0.0))

                Dim chamPlateGeometry As Projection3d
                chamPlateGeometry = New Projection3d(New LineString3d(chamPlateList), New Vector(1.0, 0.0, 0.0), DimBracketThk.Value, True)
                chamPlateGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("BracketChamPlateB") = chamPlateGeometry
            End If

            ' Ceiling Mount
            ' Upper Left,Front View
            If True Then

                ' Same quarter-round plate as BracketCurvePlateA, placed through the mirrored left
                ' frame.
                Dim symbolOrigin As New Vector(DimBracketMtGap.Value * 0.25, 0.0, DimBracketThk.Value / 2.0)
                Dim symbolOrientation As New Vector(Math.PI / 2.0, 0.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()
                ' Create Curved Plate 
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = center2Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                Dim quartercylinderLowerLeft As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                quartercylinderLowerLeft.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.6) / 2))
                quartercylinderLowerLeft.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, (DimBMGap1.Value * 1.6) / 2))
                quartercylinderLowerLeft.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBracketThk.Value / 2, (DimBMGap1.Value * 1.6) / 2))
                quartercylinderLowerLeft.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.6) / 2))
                quartercylinderLowerLeft.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.6) / 2))
                Dim curvedPlateGeometry As Revolution3d
                curvedPlateGeometry = New Revolution3d(New LineString3d(quartercylinderLowerLeft),
                                                New Vector(0.0, 0.0, 1.0),
                                                New Position(0.0, DimBracketMtGap.Value * 0.25 - DimBracketThk.Value / 2, 0.0),
                                                Math.PI / 2.0, True)
                curvedPlateGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("BracketCurvePlateB") = curvedPlateGeometry

            End If

            ' Ceiling Mount
            ' Create Top Plates
            If (DimBracketThk.Value > 0) Then
                ' Same top plate as BracketPlateA, rising DimBracketThk from the left frame
                ' origin.
                Dim symbolOrigin As New Vector(0.0, 0.0, 0.0)
                Dim symbolOrientation As New Vector(0.0, -Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                ' Create Top Plate
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = center2Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                Dim topPlateList As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' First Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.6) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))
                ' Second Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.6) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))
                ' Third Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.6) / 2, (DimBracketMtGap.Value * 0.5) / 2, False))
                ' Fourth Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.6) / 2, (DimBracketMtGap.Value * 0.5) / 2, False))
                ' Fifth Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.6) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))


                Dim topPlateGeometry As Projection3d
                topPlateGeometry = New Projection3d(New LineString3d(topPlateList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                topPlateGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("BracketPlateB") = topPlateGeometry

            End If
            ' Ceiling Mount
            ' Upper Left,Side View
            If True Then

                ' Nut at local y = +0.0254. The half-turn in center2Matrix lands it on the
                ' opposite world side from NutA1.
                Dim symbolOrigin As New Vector(0.0, DimBMGap1.Value / 2, DimBracketThk.Value)
                Dim symbolOrientation As New Vector(0.0, -Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                ' Silicon Bronze Nut 
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = center2Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim nutGeometryAA As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.008))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
                nutGeometryAA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
                Dim nutGeometryB1 As Projection3d
                nutGeometryB1 = New Projection3d(New LineString3d(nutGeometryAA), New Vector(1.0, 0.0, 0.0), 0.005, True)
                nutGeometryB1.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("NutB1") = nutGeometryB1
            End If

            ' Ceiling Mount
            ' Upper Left,Side View
            If True Then

                ' Second left nut at local y = -0.0254, which lands opposite NutA2.
                Dim symbolOrigin As New Vector(0.0, -DimBMGap1.Value / 2, DimBracketThk.Value)
                Dim symbolOrientation As New Vector(0.0, -Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                ' Silicon Bronze Nut 
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = center2Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim nutGeometryBB As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.008))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
                nutGeometryBB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
                Dim nutGeometryB2 As Projection3d
                nutGeometryB2 = New Projection3d(New LineString3d(nutGeometryBB), New Vector(1.0, 0.0, 0.0), 0.005, True)
                nutGeometryB2.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("NutB2") = nutGeometryB2
            End If

            ' Conduit
            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            orientation = New Vector(0.0, 0.0, 0.0)
            ' Body frame: dropped a further DimHeight - DimCPHeight = 0.028448 below the mount
            ' drop, giving local z = -0.055753. After the mount frame is applied it reaches
            ' -0.083058 at zero swivel, the height the cable ports 1 and 2 are computed to.
            conduit1Matrix = GetTransformationMatrix(origin, orientation)

            ' LED Body
            If (DimHeight.Value * 0.4 > 0) Then

                ' First body slab starts at z = DimHeight - DimCPHeight = 0.028448 in the body
                ' frame. The +π/2 turn about Y sends the extrusion down by 0.4×DimHeight =
                ' 0.0449072, so it ends at -0.0164592. The guard amounts to DimHeight > 0.
                Dim symbolOrigin As New Vector(0.0, 0.0, -DimCPHeight.Value + DimHeight.Value)
                Dim symbolOrientation As New Vector(0.0, Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()
                Dim ledBodyGeometry As Projection3d


                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = conduit1Matrix * symbolMatrix
                ' Body pieces are composed with conduit1Matrix and then the mount frame, so they
                ' swivel with the brackets.
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' Rectangle ±0.8×DimBMGap1 (±0.04064) by ±0.55×DimBMGap2 (±0.2898775). The long
                ' side of 0.579755 runs along the body axis, and the outlet cones are sized to
                ' fill from its ends out to DimLength/2.
                Dim conduitList1 As New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ' First Position
                conduitList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))
                ' Second Position
                conduitList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))

                ' Third Position
                conduitList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.6) / 2, (DimBMGap2.Value * 1.1) / 2, False))

                ' Fourth Position
                conduitList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.6) / 2, (DimBMGap2.Value * 1.1) / 2, False))

                ' Fifth Position
                conduitList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.6) / 2, -(DimBMGap2.Value * 1.1) / 2, False))

                ledBodyGeometry = New Projection3d(New LineString3d(conduitList1), New Vector(1, 0, 0), DimHeight.Value * 0.4, True)
                ledBodyGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("LEDBody1") = ledBodyGeometry
            End If

            ' LED Body, High-Profile
            If (DimHeight.Value * 0.3 > 0) Then

                ' Second slab starts at 0.6×DimHeight - DimCPHeight = -0.0164592, exactly where
                ' the first slab ends. It extrudes down 0.3×DimHeight = 0.0336804 to -0.0501396.
                Dim symbolOrigin As New Vector(0.0, 0.0, -DimCPHeight.Value + DimHeight.Value * 0.6)
                Dim symbolOrientation As New Vector(0.0, Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()
                Dim ledBodyGeometry As Projection3d

                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = conduit1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' Wider outline: ±DimWidth/2 (±0.08763) by ±0.565×DimBMGap2 (±0.29778325), so this
                ' slab overhangs the first one on every side with the defaults.
                Dim conduitList2 As New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ' First Position
                conduitList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))
                ' Second Position
                conduitList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))

                ' Third Position
                conduitList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimWidth.Value / 2, (DimBMGap2.Value * 1.13) / 2, False))

                ' Fourth Position
                conduitList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimWidth.Value / 2, (DimBMGap2.Value * 1.13) / 2, False))

                ' Fifth Position
                conduitList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimWidth.Value / 2, -(DimBMGap2.Value * 1.13) / 2, False))

                ledBodyGeometry = New Projection3d(New LineString3d(conduitList2), New Vector(1, 0, 0), DimHeight.Value * 0.3, True)
                ledBodyGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("LEDBody2") = ledBodyGeometry
            End If

            ' LED Cover
            If (DimHeight.Value * 0.1 > 0) Then

                ' Cover base at 0.2×DimHeight - DimCPHeight = -0.0613664. The -π/2 turn about Y
                ' extrudes it up by 0.1×DimHeight = 0.0112268, so its top is -0.0501396 and meets
                ' the bottom of the second slab.
                Dim symbolOrigin As New Vector(0.0, 0.0, -DimCPHeight.Value + DimHeight.Value * 0.2)
                Dim symbolOrientation As New Vector(0.0, -Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()
                Dim ledCoverGeometry As Projection3d

                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = conduit1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' Cover outline ±DimLEDWidth/2 (±0.075311) by ±DimLEDLength/2 (±0.3048), drawn
                ' from the LED inputs, not the body gaps.
                Dim conduitList3 As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' First Position
                conduitList3.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                ' Second Position
                conduitList3.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))
                ' Third Position
                conduitList3.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                ' Fourth Position
                conduitList3.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimLEDWidth.Value / 2, DimLEDLength.Value / 2, False))
                ' Fifth Position
                conduitList3.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimLEDWidth.Value / 2, -DimLEDLength.Value / 2, False))

                ledCoverGeometry = New Projection3d(New LineString3d(conduitList3), New Vector(1, 0, 0), DimHeight.Value * 0.1, True)
                ledCoverGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("LEDCover1") = ledCoverGeometry
            End If

            ' LED Cover, rounded part
            If True Then

                ' The y offset of -0.1×DimHeight cancels the revolution axis, which is defined at
                ' local y = +0.1×DimHeight, so the axis ends up on the body centre line at the
                ' cover's base height.
                Dim symbolOrigin As New Vector(0.0, -DimHeight.Value * 0.1, -DimCPHeight.Value + DimHeight.Value * 0.2)
                Dim symbolOrientation As New Vector(0.0, Math.PI / 2.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()
                Dim ledCoverGeometry As Revolution3d
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = conduit1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' Profile spans y ±0.1×DimHeight, so it runs from the axis out to 0.2×DimHeight.
                ' Revolving it by π gives a solid half-cylinder of radius 0.0224536 and length
                ' 0.8×DimLEDLength = 0.48768 with the defaults.
                Dim conduitList9 As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' First Position
                conduitList9.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
                ' Second Position
                conduitList9.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimHeight.Value * 0.2) / 2, (DimLEDLength.Value * 0.8) / 2))
                ' Third Position
                conduitList9.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimHeight.Value * 0.2) / 2, (DimLEDLength.Value * 0.8) / 2))
                ' fourth Position
                conduitList9.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))
                ' fifth Position
                conduitList9.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimHeight.Value * 0.2) / 2, -(DimLEDLength.Value * 0.8) / 2))

                ' Unlike the bracket shells, this profile touches the axis, so the result is solid
                ' rather than hollow.
                ledCoverGeometry = New Revolution3d(New LineString3d(conduitList9),
                                                New Vector(0.0, 0.0, 1.0),
                                                New Position(0.0, DimHeight.Value * 0.1, 0.0),
                                                Math.PI, True)
                ledCoverGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("LEDCover2") = ledCoverGeometry
            End If

            ' Outlet Ports
            ' Outlet 1
            If True Then

                ' Outlet 1 at x = DimLength/2 = 0.329438 in the body frame, turned half a turn
                ' about Z so that it points back toward the body.
                Dim symbolOrigin As New Vector(DimLength.Value / 2.0, 0.0, 0.0)
                Dim symbolOrientation As New Vector(0.0, 0.0, Math.PI)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = conduit1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' Helper cone with sizes 0.25×DimBMGap1 = 0.0127 and 0.3×DimBMGap1 = 0.01524,
                ' third size (DimLength - 1.1×DimBMGap2)/2 = (0.658876 - 0.579755)/2 = 0.0395605,
                ' and last value 0. That length is exactly the distance from the first slab's end
                ' at 0.2898775 out to 0.329438. If DimLength is less than 1.1×DimBMGap2, the
                ' length turns negative.
                Dim eccentricCone As Projection3d = geomHelper.CreateEccentricCone(OccurrenceConnection,
                                                                       (DimBMGap1.Value * 0.5) / 2,
                                                                       (DimBMGap1.Value * 0.6) / 2,
                                                                       (DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0.0)
                ' The helper's active matrix was just reset, so the cone's placement comes only
                ' from this Transform.
                eccentricCone.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("Port1") = eccentricCone

            End If

            ' Outlet 2
            If True Then

                ' Outlet 2 at x = -DimLength/2 with no rotation; the mirror of outlet 1.
                Dim symbolOrigin As New Vector(-DimLength.Value / 2.0, 0.0, 0.0)
                Dim symbolOrientation As New Vector(0.0, 0.0, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = conduit1Matrix * symbolMatrix
                symbolMatrix = ceilingMountSymbolMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                ' Same sizes as outlet 1, so the two outlets stay symmetric.
                Dim eccentricCone As Projection3d = geomHelper.CreateEccentricCone(OccurrenceConnection, (DimBMGap1.Value * 0.5) / 2,
                                                                       (DimBMGap1.Value * 0.6) / 2,
                                                                       (DimLength.Value - DimBMGap2.Value * 1.1) / 2, 0.0)
                eccentricCone.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("Port2") = eccentricCone

            End If

            ' Cable Port Matrix (Right)
            origin = New Vector(DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, 0.0)
            ' Right block frame at x = DimCMGap/2 = 0.334645, z = 0. The ceiling-side pieces built
            ' with it are never multiplied by ceilingMountSymbolMatrix, so DimSwivelAngle does not
            ' turn them.
            cablePortRBMatrix = GetTransformationMatrix(origin, orientation)

            ' Ceiling Mount
            ' Create Right Side

            ' Silicon Bronze Bolt #1 at Right Side
            origin = New Vector(-DimBracketMtGap.Value * 0.5 + DimBracketThk.Value + 0.005, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, 0.0)
            Dim bolt1Matrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

            ' Bolt offset x = -DimBracketMtGap/2 + DimBracketThk + 0.005 = -0.03556 + 0.00508 +
            ' 0.005 = -0.02548, and z = -0.027305, composed only with the right block frame.
            bolt1Matrix = GetTransformationMatrix(origin, orientation)
            bolt1Matrix = cablePortRBMatrix * bolt1Matrix
            geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            ' The cylinder sizes 0.004 and 0.005 are fixed numbers and do not follow any input.
            Dim cmBoltA1 As Projection3d = geomHelper.CreateCylinder(OccurrenceConnection, 0.004, 0.005)
            cmBoltA1.Transform(bolt1Matrix)

            Me.SimplePhysical.Outputs("CMBoltA1") = cmBoltA1
            ' Ceiling Mount
            ' right End ceiling mount top side, part1
            If (DimBracketThk.Value > 0) Then
                ' Create Ceiling Block Beside Block right end
                Dim upperPlateOrigin As New Vector(-DimBracketMtGap.Value / 2, 0.0, -DimBracketMtGap.Value * 0.25)
                ' Block offset x = -DimBracketMtGap/2 = -0.03556, z = -DimBracketMtGap/4 =
                ' -0.01778. The half-turn about X sends +z to -z, so the trapezoid's narrow edge
                ' hangs below its wide edge.
                Dim upperPlateOrientation As New Vector(Math.PI, 0.0, 0.0)
                Dim upperPlateMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                upperPlateMatrix = GetTransformationMatrix(upperPlateOrigin, upperPlateOrientation)
                upperPlateMatrix = cablePortRBMatrix * upperPlateMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Trapezoid: wide edge ±0.6×DimBMGap1 (±0.03048) at z = 0, narrow edge
                ' ±0.3×DimBMGap1 (±0.01524) at 0.65×(DimCMHeight - DimHeight) = 0.0354965,
                ' extruded by DimBracketThk.
                Dim blockList As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.6, 0.0))
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBMGap1.Value * 0.6, 0.0))
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBMGap1.Value * 0.3, ((DimCMHeight.Value - DimHeight.Value) * 0.65)))
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.3, ((DimCMHeight.Value - DimHeight.Value) * 0.65)))
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.6, 0.0))
                Dim BlockGeometry As Projection3d

                BlockGeometry = New Projection3d(New LineString3d(blockList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                BlockGeometry.Transform(upperPlateMatrix)
                Me.SimplePhysical.Outputs("CMChamPlateA") = BlockGeometry

            End If

            ' Ceiling Mount
            ' Right End side view Lower side Corner A 
            If True Then

                ' Corner plate offset x = -DimBracketMtGap/4, z = -DimBracketThk/2. Its Euler
                ' angles are a quarter turn about X and a half-turn about Y.
                Dim symbolOrigin As New Vector(-DimBracketMtGap.Value * 0.25, 0.0, -DimBracketThk.Value / 2.0)
                Dim symbolOrientation As New Vector(Math.PI / 2.0, -Math.PI, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                ' Create Curved Plate 
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = cablePortRBMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim quartercylinderFrontLowerA As New Collection(Of Ingr.SP3D.Common.Middle.Position)

                ' Same shell profile as the bracket-side plates, but 0.6×DimBMGap1 wide each way
                ' (±0.03048) instead of 0.8.
                quartercylinderFrontLowerA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.2) / 2))
                quartercylinderFrontLowerA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, (DimBMGap1.Value * 1.2) / 2))
                quartercylinderFrontLowerA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBracketThk.Value / 2, (DimBMGap1.Value * 1.2) / 2))
                quartercylinderFrontLowerA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.2) / 2))
                quartercylinderFrontLowerA.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.2) / 2))
                Dim curvedPlateGeometry As Revolution3d

                ' The same axis offset as the bracket shells, so the inner and outer radii are
                ' again DimBracketMtGap/4 - DimBracketThk and DimBracketMtGap/4.
                curvedPlateGeometry = New Revolution3d(New LineString3d(quartercylinderFrontLowerA),
                                                New Vector(0.0, 0.0, 1.0), New Position(0.0, DimBracketMtGap.Value * 0.25 - DimBracketThk.Value / 2, 0.0),
                                                Math.PI / 2.0, True)
                curvedPlateGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("CMCurvePlateA") = curvedPlateGeometry
            End If

            ' Ceiling Mount
            ' Create Right Side

            ' Silicon Bronze Bolt #2 at Right Side
            origin = New Vector(-DimBracketMtGap.Value * 0.5 + DimBracketThk.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            ' First block nut at x = -DimBracketMtGap/2 + DimBracketThk = -0.03048, one plate
            ' thickness inboard of the block offset at -0.03556. With no rotation, it extrudes
            ' along +X by 0.005.
            orientation = New Vector(0.0, 0.0, 0.0)
            Dim bolt2Matrix As New Ingr.SP3D.Common.Middle.Matrix4X4()
            bolt2Matrix = GetTransformationMatrix(origin, orientation)
            bolt2Matrix = cablePortRBMatrix * bolt2Matrix

            geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

            Dim cmNutA1 As Projection3d
            Dim cmNutList1 As New Collection(Of Ingr.SP3D.Common.Middle.Position)
            ' Same 0.008-circumradius hexagon used for every nut in this method.
            cmNutList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
            cmNutList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
            cmNutList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
            cmNutList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.008))
            cmNutList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
            cmNutList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
            cmNutList1.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
            cmNutA1 = New Projection3d(New LineString3d(cmNutList1), New Vector(1.0, 0.0, 0.0), 0.005, True)
            cmNutA1.Transform(bolt2Matrix)
            Me.SimplePhysical.Outputs("CMNutA1") = cmNutA1
            ' Silicon Bronze Bolt #3 at Right Side
            origin = New Vector(-DimBracketMtGap.Value * 0.5 - DimBracketThk.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            ' The half-turn about Y reverses the extrusion direction. This nut starts at x =
            ' -0.03556 - 0.00508 = -0.04064 and extends toward -X, so the two nuts face away from
            ' each other across a gap of 2×DimBracketThk.
            orientation = New Vector(0.0, Math.PI, 0.0)
            geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

            Dim cmnutA2 As Projection3d
            Dim cmNutList2 As New Collection(Of Ingr.SP3D.Common.Middle.Position)
            cmNutList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
            cmNutList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
            cmNutList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
            cmNutList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.008))
            cmNutList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
            cmNutList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
            cmNutList2.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
            cmnutA2 = New Projection3d(New LineString3d(cmNutList2), New Vector(1.0, 0.0, 0.0), 0.005, True)
            ' The profile is built before its matrix. The order does not matter, because the
            ' placement is applied only by the Transform call that follows.
            bolt2Matrix = GetTransformationMatrix(origin, orientation)
            bolt2Matrix = cablePortRBMatrix * bolt2Matrix

            cmnutA2.Transform(bolt2Matrix)
            Me.SimplePhysical.Outputs("CMNutA2") = cmnutA2

            ' Ceiling Mount
            ' Create Top Plates
            If (DimBracketThk.Value > 0) Then
                ' Create Right Block (Side) Plate
                Dim upperPlateOrigin As New Vector(0.0, 0.0, 0.0)
                ' Side plate at the block frame origin. The +π/2 turn about Y sends the extrusion
                ' downward by DimBracketThk.
                Dim upperPlateOrientation As New Vector(0.0, Math.PI / 2.0, 0.0)
                Dim upperPlateMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                upperPlateMatrix = GetTransformationMatrix(upperPlateOrigin, upperPlateOrientation)
                upperPlateMatrix = cablePortRBMatrix * upperPlateMatrix
                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                ' Rectangle ±0.6×DimBMGap1 (±0.03048) by ±DimBracketMtGap/4 (±0.01778), matching
                ' the width of the corner plate.
                Dim topPlateList As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' First Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.2) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))
                ' Second Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.2) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))
                ' Third Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.2) / 2, (DimBracketMtGap.Value * 0.5) / 2, False))
                ' Fourth Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.2) / 2, (DimBracketMtGap.Value * 0.5) / 2, False))
                ' Fifth Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.2) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))

                Dim topPlateGeometry As Projection3d
                topPlateGeometry = New Projection3d(New LineString3d(topPlateList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                topPlateGeometry.Transform(upperPlateMatrix)
                Me.SimplePhysical.Outputs("CMPlateA") = topPlateGeometry
            End If

            ' Cable Port Matrix (Left)
            origin = New Vector(-DimCMGap.Value / 2, 0.0, 0.0)
            ' Left block frame at x = -0.334645 with a half-turn about Z, so the left block pieces
            ' reuse the right side's local offsets and come out mirrored.
            orientation = New Vector(0.0, 0.0, Math.PI)
            cablePortRFMatrix = GetTransformationMatrix(origin, orientation)

            ' Ceiling Mount
            ' Create Left Side

            ' Silicon Bronze Bolt #1 at Left Side
            origin = New Vector(-DimBracketMtGap.Value * 0.5 + DimBracketThk.Value + 0.005, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            ' Same offset as CMBoltA1; only the frame differs.
            orientation = New Vector(0.0, 0.0, 0.0)
            Dim bolt1Matrix1 As New Ingr.SP3D.Common.Middle.Matrix4X4()
            bolt1Matrix1 = GetTransformationMatrix(origin, orientation)
            bolt1Matrix1 = cablePortRFMatrix * bolt1Matrix1
            geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            Dim cmBoltB1 As Projection3d = geomHelper.CreateCylinder(OccurrenceConnection, 0.004, 0.005)
            cmBoltB1.Transform(bolt1Matrix1)

            Me.SimplePhysical.Outputs("CMBoltB1") = cmBoltB1
            ' Ceiling Mount
            ' left End ceiling mount top side, part2
            If (DimBracketThk.Value > 0) Then
                ' Same flipped trapezoid as CMChamPlateA, placed by cablePortRFMatrix.
                Dim upperPlateOrigin As New Vector(-DimBracketMtGap.Value / 2, 0.0, -DimBracketMtGap.Value * 0.25)
                Dim upperPlateOrientation As New Vector(Math.PI, 0.0, 0.0)
                Dim upperPlateMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                upperPlateMatrix = GetTransformationMatrix(upperPlateOrigin, upperPlateOrientation)
                upperPlateMatrix = cablePortRFMatrix * upperPlateMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                Dim blockList As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.6, 0.0))
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBMGap1.Value * 0.6, 0.0))
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBMGap1.Value * 0.3, ((DimCMHeight.Value - DimHeight.Value) * 0.65)))
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.3, ((DimCMHeight.Value - DimHeight.Value) * 0.65)))
                blockList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBMGap1.Value * 0.6, 0.0))
                Dim BlockGeometry As Projection3d

                BlockGeometry = New Projection3d(New LineString3d(blockList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                BlockGeometry.Transform(upperPlateMatrix)
                Me.SimplePhysical.Outputs("CMChamPlateB") = BlockGeometry

            End If

            ' Ceiling Mount
            ' Left End side view Lower side Corner B 
            If True Then

                ' Same corner shell as CMCurvePlateA, placed by the left block frame.
                Dim symbolOrigin As New Vector(-DimBracketMtGap.Value * 0.25, 0.0, -DimBracketThk.Value / 2.0)
                Dim symbolOrientation As New Vector(Math.PI / 2.0, -Math.PI, 0.0)
                Dim symbolMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                ' Create Curved Plate 
                symbolMatrix = GetTransformationMatrix(symbolOrigin, symbolOrientation)
                symbolMatrix = cablePortRFMatrix * symbolMatrix

                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
                Dim quartercylinderFrontLowerB As New Collection(Of Ingr.SP3D.Common.Middle.Position)

                quartercylinderFrontLowerB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.2) / 2))
                quartercylinderFrontLowerB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, (DimBMGap1.Value * 1.2) / 2))
                quartercylinderFrontLowerB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBracketThk.Value / 2, (DimBMGap1.Value * 1.2) / 2))
                quartercylinderFrontLowerB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.2) / 2))
                quartercylinderFrontLowerB.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -DimBracketThk.Value / 2, -(DimBMGap1.Value * 1.2) / 2))
                Dim curvedPlateGeometry As Revolution3d

                curvedPlateGeometry = New Revolution3d(New LineString3d(quartercylinderFrontLowerB),
                                                New Vector(0.0, 0.0, 1.0), New Position(0.0, DimBracketMtGap.Value * 0.25 - DimBracketThk.Value / 2, 0.0),
                                                Math.PI / 2.0, True)
                curvedPlateGeometry.Transform(symbolMatrix)
                Me.SimplePhysical.Outputs("CMCurvePlateB") = curvedPlateGeometry
            End If

            ' Ceiling Mount
            ' Create Left Side

            ' Silicon Bronze Bolt #2 at Left Side
            origin = New Vector(-DimBracketMtGap.Value * 0.5 + DimBracketThk.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            ' Same offset as CMNutA1, composed with the left block frame.
            orientation = New Vector(0.0, 0.0, 0.0)

            Dim bolt2Matrix1 As New Ingr.SP3D.Common.Middle.Matrix4X4()
            bolt2Matrix1 = GetTransformationMatrix(origin, orientation)
            bolt2Matrix1 = cablePortRFMatrix * bolt2Matrix1

            geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

            Dim cmNutB1 As Projection3d
            Dim cmNutList4 As New Collection(Of Ingr.SP3D.Common.Middle.Position)
            cmNutList4.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
            cmNutList4.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
            cmNutList4.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
            cmNutList4.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.008))
            cmNutList4.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
            cmNutList4.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
            cmNutList4.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
            cmNutB1 = New Projection3d(New LineString3d(cmNutList4), New Vector(1.0, 0.0, 0.0), 0.005, True)
            cmNutB1.Transform(bolt2Matrix1)
            Me.SimplePhysical.Outputs("CMNutB1") = cmNutB1
            ' Silicon Bronze Bolt #3 at Left Side
            origin = New Vector(-DimBracketMtGap.Value * 0.5 - DimBracketThk.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            ' Half-turn about Y, as for CMNutA2, so this nut extends outward from x = -0.04064 in
            ' the left frame.
            orientation = New Vector(0.0, Math.PI, 0.0)
            geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())
            Dim cmNutB2 As Projection3d
            Dim cmNutList5 As New Collection(Of Ingr.SP3D.Common.Middle.Position)
            cmNutList5.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
            cmNutList5.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
            cmNutList5.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
            cmNutList5.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.008))
            cmNutList5.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, 0.004))
            cmNutList5.Add(New Ingr.SP3D.Common.Middle.Position(0.0, Math.Sin(Math.PI / 3.0) * 0.008, -0.004))
            cmNutList5.Add(New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, -0.008))
            cmNutB2 = New Projection3d(New LineString3d(cmNutList5), New Vector(1.0, 0.0, 0.0), 0.005, True)
            ' Overwrites bolt2Matrix, last set for the right side, with a matrix built from the
            ' left frame cablePortRFMatrix. CMNutA2 was already transformed, so it keeps its
            ' placement.
            bolt2Matrix = GetTransformationMatrix(origin, orientation)
            bolt2Matrix = cablePortRFMatrix * bolt2Matrix
            cmNutB2.Transform(bolt2Matrix)
            Me.SimplePhysical.Outputs("CMNutB2") = cmNutB2
            ' Ceiling Mount
            ' Create Top Plates
            If (DimBracketThk.Value > 0) Then
                ' Create Left Block (Side) Plate
                Dim upperPlateOrigin As New Vector(0.0, 0.0, 0.0)
                ' Same downward side plate as CMPlateA, placed by the left frame.
                Dim upperPlateOrientation As New Vector(0.0, Math.PI / 2.0, 0.0)
                Dim upperPlateMatrix As New Ingr.SP3D.Common.Middle.Matrix4X4()

                upperPlateMatrix = GetTransformationMatrix(upperPlateOrigin, upperPlateOrientation)
                upperPlateMatrix = cablePortRFMatrix * upperPlateMatrix
                geomHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4())

                Dim topPlateList As New Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' First Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.2) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))
                ' Second Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.2) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))
                ' Third Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, (DimBMGap1.Value * 1.2) / 2, (DimBracketMtGap.Value * 0.5) / 2, False))
                ' Fourth Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.2) / 2, (DimBracketMtGap.Value * 0.5) / 2, False))
                ' Fifth Position
                topPlateList.Add(New Ingr.SP3D.Common.Middle.Position(0.0, -(DimBMGap1.Value * 1.2) / 2, -(DimBracketMtGap.Value * 0.5) / 2, False))

                Dim topPlateGeometry As Projection3d
                topPlateGeometry = New Projection3d(New LineString3d(topPlateList), New Vector(1, 0, 0), DimBracketThk.Value, True)
                topPlateGeometry.Transform(upperPlateMatrix)
                Me.SimplePhysical.Outputs("CMPlateB") = topPlateGeometry
            End If

            ' Recalculate matrix for center positions.
            ' Add swivel rotation and translation.
            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(DimSwivelAngle.Value, 0.0, 0.0)
            ' Recomputes the mount, bracket, body and block frames from the same inputs and
            ' formulas used earlier. No input changes during the method, so each matrix receives
            ' the value it already held.
            ceilingMountSymbolMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2 - DimBracketMtGap.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, 0.0)
            center1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-(DimCMGap.Value / 2 - DimBracketMtGap.Value), 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, Math.PI)
            center2Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            orientation = New Vector(0.0, 0.0, 0.0)
            conduit1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, 0.0)
            cablePortRBMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, Math.PI)
            cablePortRFMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(DimSwivelAngle.Value, 0.0, 0.0)
            ' This group and each one after it repeat the same six assignments with identical
            ' results.
            ceilingMountSymbolMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2 - DimBracketMtGap.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, 0.0)
            center1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-(DimCMGap.Value / 2 - DimBracketMtGap.Value), 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, Math.PI)
            center2Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            orientation = New Vector(0.0, 0.0, 0.0)
            conduit1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, 0.0)
            cablePortRBMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, Math.PI)
            cablePortRFMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(DimSwivelAngle.Value, 0.0, 0.0)
            ceilingMountSymbolMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2 - DimBracketMtGap.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, 0.0)
            center1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-(DimCMGap.Value / 2 - DimBracketMtGap.Value), 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, Math.PI)
            center2Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            orientation = New Vector(0.0, 0.0, 0.0)
            conduit1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, 0.0)
            cablePortRBMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, Math.PI)
            cablePortRFMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(DimSwivelAngle.Value, 0.0, 0.0)
            ceilingMountSymbolMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2 - DimBracketMtGap.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, 0.0)
            center1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-(DimCMGap.Value / 2 - DimBracketMtGap.Value), 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, Math.PI)
            center2Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            orientation = New Vector(0.0, 0.0, 0.0)
            conduit1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, 0.0)
            cablePortRBMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, Math.PI)
            cablePortRFMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(DimSwivelAngle.Value, 0.0, 0.0)
            ceilingMountSymbolMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2 - DimBracketMtGap.Value, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, 0.0)
            center1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-(DimCMGap.Value / 2 - DimBracketMtGap.Value), 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2)
            orientation = New Vector(0.0, 0.0, Math.PI)
            center2Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(0.0, 0.0, -(DimCMHeight.Value - DimHeight.Value) / 2 - (DimHeight.Value - DimCPHeight.Value))
            orientation = New Vector(0.0, 0.0, 0.0)
            conduit1Matrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, 0.0)
            cablePortRBMatrix = GetTransformationMatrix(origin, orientation)

            origin = New Vector(-DimCMGap.Value / 2, 0.0, 0.0)
            orientation = New Vector(0.0, 0.0, Math.PI)
            cablePortRFMatrix = GetTransformationMatrix(origin, orientation)


        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace intact, so a
            ' failure in any piece stops construction and reaches the caller.
            Throw
        End Try
    End Sub
#End Region

#Region "Evaluate"
    ''' <summary>
    ''' Evaluates the assembly.
    ''' </summary>

    Public Overrides Sub EvaluateAssembly()
        ' Each of the four outputs follows the same rule. If the user deleted it, it is left
        ' alone. If it is missing, it is created, and creation also places it. If it exists, it is
        ' re-placed only when the user has not taken control of its behaviour.
        ' CanDeleteIndependently is then set to that same control flag. The datum is handled
        ' first, then ports 1 to 3, then weight and CG. CType here throws InvalidCastException if
        ' the occurrence is not an Equipment.
        Try
            ' Get the equipment occurrence
            _equipment = CType(Occurrence, Equipment)

            ' Evaluate output 1
            If (DatumPoint1.HasBeenDeletedByUser = False) Then
                If DatumPoint1.Output Is Nothing Then
                    ' Create methods evaluate their own result before returning, so a newly
                    ' created output is already placed when stored.
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If IsBehaviorControlledByUser(DatumPoint1.Output) = False Then
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' Re-read after the create or evaluate step, so the flag reflects the output as it
                ' now stands.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Evaluate output 2
            If (CablePort1.HasBeenDeletedByUser = False) Then
                If CablePort1.Output Is Nothing Then
                    ' Port indices 1, 2 and 3 passed in the create methods match the output order
                    ' CablePort1 to CablePort3.
                    CablePort1.Output = CreateCablePort1()
                Else
                    If IsBehaviorControlledByUser(CablePort1.Output) = False Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Evaluate output 3
            If (CablePort2.HasBeenDeletedByUser = False) Then
                If CablePort2.Output Is Nothing Then
                    ' Same pattern as port 1, using the mirrored placement of port 2.
                    CablePort2.Output = CreateCablePort2()
                Else
                    If IsBehaviorControlledByUser(CablePort2.Output) = False Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' Evaluate output 4
            If (CablePort3.HasBeenDeletedByUser = False) Then
                If CablePort3.Output Is Nothing Then
                    ' Port 3 follows the same pattern but is placed between the brackets instead
                    ' of at a body end.
                    CablePort3.Output = CreateCablePort3()
                Else
                    If IsBehaviorControlledByUser(CablePort3.Output) = False Then
                        EvaluateCablePort3(CablePort3.Output)
                    End If
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If
            ' evaluate the weight and Center of Gravity
            EvaluateWeightCG(Me.Occurrence)
        Catch ex As Exception
            ' Rethrows unchanged, so any failure aborts the whole evaluation after the outputs
            ' already processed.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates the cable port 1 output.
    ''' </summary>
    ''' <returns>The new cable port 1 as a BusinessObject.</returns>
    Private Function CreateCablePort1() As BusinessObject
        ' Creates the port with the part number of the equipment's part and index 1, then
        ' evaluates it immediately so it is placed before being returned.
        Dim returnPort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        returnPort.PortConstraint.ReferenceGeometry = Me.CablePort1.Output
        Dim businessObject As BusinessObject = returnPort

        EvaluateCablePort1(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates cable port 1.
    ''' </summary>
    ''' <param name="businessObject">The cable port 1 to be evaluated.</param>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' Throws InvalidCastException if the object passed in is not a CablePort.
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        ' Coordinate-matrix placement means the location and normal set below fully define the
        ' port.
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.CoordinateMatrix
        ' Let d = (DimHeight - DimCPHeight) + (DimCMHeight - DimHeight)/2 = 0.028448 + 0.027305 =
        ' 0.055753. The point (0, 0, -d) is turned about X by DimSwivelAngle, giving (0, d·sin,
        ' -d·cos), then dropped 0.027305. At zero swivel the port sits at (0.329438, 0,
        ' -0.083058), matching what the mount and body frames do to the outlet position. That
        ' keeps the port on the swivelled graphic.
        Dim origin As New Vector(((DimLength.Value) / 2), Math.Sin(DimSwivelAngle.Value) * ((DimHeight.Value - DimCPHeight.Value) + ((DimCMHeight.Value - DimHeight.Value) / 2)), -((DimCMHeight.Value - DimHeight.Value) / 2) - Math.Cos(DimSwivelAngle.Value) * ((DimHeight.Value - DimCPHeight.Value) + ((DimCMHeight.Value - DimHeight.Value) / 2)))
        Dim orientation As New Vector(0.0, 0.0, 0.0)
        ' _equipment.Matrix on the left carries the local placement into model coordinates. CType
        ' is needed because GetTransformationMatrix returns Object.
        Dim matrix As Ingr.SP3D.Common.Middle.Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, orientation), Ingr.SP3D.Common.Middle.Matrix4X4)

        ' The location is the matrix translation and the normal is the local X axis. With zero
        ' orientation the normal is +X, pointing out of the right end.
        cablePort.Location = matrix.Origin
        cablePort.NormalVector = matrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the cable port 2 output.
    ''' </summary>
    ''' <returns>The new cable port 2 as a BusinessObject.</returns>
    Private Function CreateCablePort2() As BusinessObject
        ' Same as port 1 with index 2.
        Dim returnPort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        returnPort.PortConstraint.ReferenceGeometry = Me.CablePort2.Output
        Dim businessObject As BusinessObject = returnPort

        EvaluateCablePort2(businessObject)

        Return businessObject
    End Function
    ''' <summary>
    ''' Evaluates cable port 2.
    ''' </summary>
    ''' <param name="businessObject">The cable port 2 to be evaluated.</param>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        cablePort.PortConstraint.PortPlacementType = PortPlacementType.CoordinateMatrix
        ' Same height formula as port 1 with x negated, so both end ports share one swivel path.
        Dim origin As New Vector((-DimLength.Value / 2), Math.Sin(DimSwivelAngle.Value) * ((DimHeight.Value - DimCPHeight.Value) + ((DimCMHeight.Value - DimHeight.Value) / 2)), -((DimCMHeight.Value - DimHeight.Value) / 2) - Math.Cos(DimSwivelAngle.Value) * ((DimHeight.Value - DimCPHeight.Value) + ((DimCMHeight.Value - DimHeight.Value) / 2)))
        ' A half-turn about Z makes the X axis, and so the normal, point along -X, out of the left
        ' end.
        Dim orientation As New Vector(0.0, 0.0, Math.PI)
        Dim matrix As Ingr.SP3D.Common.Middle.Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, orientation), Ingr.SP3D.Common.Middle.Matrix4X4)

        cablePort.Location = matrix.Origin
        cablePort.NormalVector = matrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the cable port 3 output.
    ''' </summary>
    ''' <returns>The new cable port 3 as a BusinessObject.</returns>
    Private Function CreateCablePort3() As BusinessObject
        ' Same as port 1 with index 3.
        Dim returnPort As New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        returnPort.PortConstraint.ReferenceGeometry = Me.CablePort3.Output
        Dim businessObject As BusinessObject = returnPort

        EvaluateCablePort3(businessObject)

        Return businessObject
    End Function
    ''' <summary>
    ''' Evaluates cable port 3.
    ''' </summary>
    ''' <param name="businessObject">The cable port 3 to be evaluated.</param>
    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = CType(businessObject, CablePort)

        cablePort.PortConstraint.PortPlacementType = PortPlacementType.CoordinateMatrix
        ' Uses only (DimCMHeight - DimHeight)/2 = 0.027305 as the swing radius. At zero swivel
        ' this gives (0, 0, -0.05461), the level the swivelled bracket pieces reach.
        Dim origin As New Vector(0.0, Math.Sin(DimSwivelAngle.Value) * ((DimCMHeight.Value - DimHeight.Value) / 2), -((DimCMHeight.Value - DimHeight.Value) / 2) - Math.Cos(DimSwivelAngle.Value) * ((DimCMHeight.Value - DimHeight.Value) / 2))
        ' At zero swivel the angles (0, -π/2, π/2) give the quaternion (0.5, -0.5, 0.5, 0.5) and
        ' an X axis of (0, 0, 1), so the normal points up. The swivel angle is subtracted from the
        ' Y component to tilt it with the fixture.
        Dim orientation As New Vector(0.0, (-Math.PI / 2) - (DimSwivelAngle.Value), (Math.PI / 2))
        Dim matrix As Ingr.SP3D.Common.Middle.Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(origin, orientation), Ingr.SP3D.Common.Middle.Matrix4X4)

        cablePort.Location = matrix.Origin
        cablePort.NormalVector = matrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the center datum output.
    ''' </summary>
    ''' <returns>The new center datum as a BusinessObject.</returns>
    Private Function CreateDatumPoint1() As BusinessObject
        ' The datum is made in the reference geometry aspect with axis direction -X at the origin,
        ' then evaluated so it is positioned relative to its parent before being returned.
        Dim geometryBO As BusinessObject = Nothing
        'Geometry should be placed at Equipment Origin
        Dim position As New Position(0, 0, 0)
        ' Create the center point as an offset from the origin point.
        Dim symbolGeometry As GenericShape = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.NegativeX, position, False)
        geometryBO = symbolGeometry

        ' Evaluating here applies the same relative position used on later re-evaluations, so a
        ' new datum and a re-evaluated one match.
        EvaluateDatumPoint1(geometryBO)

        Return geometryBO
    End Function

    ''' <summary>
    ''' Creates the center datum.
    ''' </summary>
    ''' <param name="geometryBO">The geometryBO to be constructed.</param>
    Private Sub EvaluateDatumPoint1(ByVal geometryBO As BusinessObject)
        ' Cast to geometry.
        Dim symbolGeometry As GenericShape = CType(geometryBO, GenericShape)

        ' Geometry should be placed at Equipment Origin
        Dim position As New Position(0, 0, 0)
        ' Create the center point as an offset from the origin point.
        SetChildPositonRelativeToParent(symbolGeometry, position)
    End Sub

    ' Calculate arctan
    Private Function ArcTan(ByVal d As Double) As Double
        ' Returns radians in the open range (-π/2, π/2).
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Flattens a PipePortDef into plain public fields. Codes such as EndPractice, PressureRating
    ''' and TerminationClass are kept as Long numbers without interpretation.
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
        ''' Copies each property one to one, except for FlangeProjection and SeatingDepth, which
        ''' depend on TerminationClass.
        ''' </summary>
        Public Sub New(ByVal pipePortDef As PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            ' The combined field FlangeProjectionOrSocketOffset is copied for every termination
            ' class. Only the split FlangeProjection below depends on the class.
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' Only class 5 fills FlangeProjection and SeatingDepth, from the combined offset and
            ' depth fields. Any other class sets both to 0.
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
            ' The nominal size and its unit string are split into two fields, so they must be read
            ' together to interpret NPD.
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
            ' Copied regardless of class, unlike SeatingDepth, which takes this value only for
            ' class 5.
            SeatingOrGrooveOrSocketDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            TerminationClass = pipePortDef.TerminationClass
            TerminationSubClass = pipePortDef.TerminationSubClass
            WallThicknessOrGrooveSetback = pipePortDef.WallThicknessOrGrooveSetback
        End Sub
    End Class
#End Region

#Region "Weight & CG Methods"
    ''' <summary>
    ''' Evaluates the weight and center of gravity of the assembly.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub
#End Region

End Class
