''' <summary>
''' Builds the solid geometry of a pole-mounted assembly from its dimension inputs and keeps two
''' assembly outputs, a datum point and a cable port, in step with it. ConstructOutputs places every
''' piece (two stacked pole cylinders, two identical clamp sets of nuts, plates, angle rods and
''' U-bolts at two heights, and an arm, head and hinges at the pole top) by chaining matrices from
''' GetTransformationMatrix: part frame, then clamp or head frame, then the piece's local placement.
''' EvaluateAssembly runs separately; it first stores the occurrence in _equipment, which the cable
''' port methods then read for the part number and the equipment matrix.
''' </summary>
<Ingr.SP3D.Common.Middle.CacheOptionAttribute(CType(4, Ingr.SP3D.Common.Middle.CacheOptionType)), Ingr.SP3D.Common.Middle.VariableOutputs(), Ingr.SP3D.Common.Middle.Services.SymbolVersion("1.0.0.0")>
Public Class V65HUniversal
    Inherits Ingr.SP3D.Equipment.Middle.Services.EquipmentAssemblyDefinition
    Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG

    ''' <summary>
    ''' Assigned from Occurrence at the start of EvaluateAssembly; CreateCablePort1 and
    ''' EvaluateCablePort1 dereference it, so they only work after that assignment has run.
    ''' </summary>
    Private _equipment As Ingr.SP3D.Equipment.Middle.Equipment

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The first argument of each input attribute is its symbol input index: the catalog part is 1
    ''' and the dimension inputs run from 2 to 23, each with its default as the last argument.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputCatalogPart(1)>
    Public InputCatalogPart As Ingr.SP3D.Common.Middle.InputCatalogPart

    ''' <summary>
    ''' Halved to give the adjustable pole's cylinder radius; the default 0.0381 gives a radius of
    ''' 0.01905.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(2, "DimAPDia", "Adjustable Pole Diameter", 0.0381)>
    Public DimAPDia As Ingr.SP3D.Common.Middle.InputDouble

    <Ingr.SP3D.Common.Middle.InputDouble(3, "DimArmWid", "Arm Width", 0.088646)>
    Public DimArmWid As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Used well beyond the bottom pole: half of it sets the pole radius, the part frame X offset
    ''' and the plates' inner faces, and (DimBPDia + DimUBDia) / 2 sets both the U-bolt leg spacing
    ''' and the torus bend radius.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(4, "DimBPDia", "Bottom Pole Diameter", 0.0508)>
    Public DimBPDia As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Sets the bottom pole's length, the Z start of the adjustable pole and, added to DimAPLen,
    ''' the height of the head frame.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(5, "DimBPLen", "Bottom Pole Length", 1.64592)>
    Public DimBPLen As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Full height of the rectangular section of every clamp plate; the profile spans ±DimClampH /
    ''' 2.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(6, "DimClampH", "Clamp Height", 0.0508)>
    Public DimClampH As Ingr.SP3D.Common.Middle.InputDouble

    <Ingr.SP3D.Common.Middle.InputDouble(7, "DimClampL", "Clamp Length", 0.1778)>
    Public DimClampL As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Serves as the plate thickness, the hex nut depth, and (times six) part of each U-bolt leg's
    ''' length; a value of 0 or less removes all four hex nuts.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(8, "DimClampThk", "Clamp Thickness", 0.00508)>
    Public DimClampThk As Ingr.SP3D.Common.Middle.InputDouble

    <Ingr.SP3D.Common.Middle.InputDouble(9, "DimClampW", "Clamp Width", 0.1016)>
    Public DimClampW As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Fed into GetTransformationMatrix as a negative Y Euler angle, so it is in radians and tilts
    ''' the arm, head and hinges about the arm pivot; the default 0 leaves them untilted.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(10, "DimTHatAngle", "Top Hat Angle", 0.0#)>
    Public DimTHatAngle As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Controls the head cylinder's length, the arm's depth, the lower arm block's height (four
    ''' thirds of it) and the hinge profiles; the head is drawn only when it is positive.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(11, "DimTHatDep", "Top Hat Depth", 0.045212)>
    Public DimTHatDep As Ingr.SP3D.Common.Middle.InputDouble

    <Ingr.SP3D.Common.Middle.InputDouble(12, "DimTHatWid", "Top Hat Width", 0.295148)>
    Public DimTHatWid As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Its half is the head cylinder radius; 99% of that radius places the hinges, and the hinge
    ''' reach uses the difference from DimTHatWid.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(13, "DimHeadDia", "Head Diameter", 0.258572)>
    Public DimHeadDia As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Arm reach from the pole axis: the arm extrusion is DimHToPole + 0.030607 long, starting at x
    ''' = -0.030607, so with no tilt it ends exactly DimHToPole from the axis.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(14, "DimHToPole", "Head to Pole Center", 0.24765)>
    Public DimHToPole As Ingr.SP3D.Common.Middle.InputDouble

    <Ingr.SP3D.Common.Middle.InputDouble(15, "DimLFLen", "Light Fixture Length", 0.407162)>
    Public DimLFLen As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Read as a Boolean in ConstructOutputs: any nonzero value counts as true, while 0 suppresses
    ''' the lower arm block, arm, head and both hinges.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(16, "DimTopHat", "Top Hat", 1.0#)>
    Public DimTopHat As Ingr.SP3D.Common.Middle.InputDouble

    <Ingr.SP3D.Common.Middle.InputDouble(17, "DimTubeDia", "Handrail Tube Diameter", 0.0381)>
    Public DimTubeDia As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Sets the U-bolt rod radius (half of it), the hex nut's corner radius, and several clamp
    ''' offsets that are multiples of it.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(18, "DimUBDia", "U-Bolt Diameter", 0.01016)>
    Public DimUBDia As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Added to twice DimUBDia to form one leg of the 45-degree angle rods; the rod length is that
    ''' sum divided by sin(π/4).
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(19, "DimABar", "Angle Bar Size", 0.0508)>
    Public DimABar As Ingr.SP3D.Common.Middle.InputDouble

    <Ingr.SP3D.Common.Middle.InputDouble(20, "DimAPLen", "Adjustable Pole Length", 1.09728)>
    Public DimAPLen As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Height of the first clamp frame; the part frame is shifted by -DimClOff1 in Z, so the first
    ''' clamp ends up at Z = 0 of the part and the pole foot at -DimClOff1 (default -1.016).
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(21, "DimClOff1", "Clamp Offset 1", 1.016)>
    Public DimClOff1 As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Height of the second clamp frame; with the part frame's -DimClOff1 shift, it sits DimClOff2
    ''' - DimClOff1 above the first (default 1.143 - 1.016 = 0.127).
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(22, "DimClOff2", "Clamp Offset 2", 1.143)>
    Public DimClOff2 As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Z Euler angle, in radians, of the head frame at the pole top; it turns the arm, head and
    ''' hinges about the pole axis but leaves the poles and clamps unturned.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.InputDouble(23, "DimPoleRot", "Pole Rotation Angle", 0.0#)>
    Public DimPoleRot As Ingr.SP3D.Common.Middle.InputDouble

    ''' <summary>
    ''' Assembly output 1, created and refreshed by EvaluateAssembly through CreateDatumPoint1 and
    ''' EvaluateDatumPoint1.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.Services.AssemblyOutput(1, "DatumPoint1"),
                Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagement("IJUADATUMSHAPE", CType(0, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))>
    Public DatumPoint1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput
    ''' <summary>
    ''' Assembly output 2, created and refreshed by EvaluateAssembly through CreateCablePort1 and
    ''' EvaluateCablePort1.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.Services.AssemblyOutput(2, "CablePort1"),
                Ingr.SP3D.Equipment.Middle.Services.CustomPropertyManagement("IJNOZZLEORIENTATION", CType(2, Ingr.SP3D.Equipment.Middle.Services.CustomPropertyStatus))>
    Public CablePort1 As Ingr.SP3D.Common.Middle.Services.AssemblyOutput

    ''' <summary>
    ''' Each SimplePhysical.Outputs(name) assignment in ConstructOutputs adds one solid to this
    ''' aspect; a piece whose guard condition fails is simply not added that time.
    ''' </summary>
    <Ingr.SP3D.Common.Middle.Aspect("Physical", "Physical Aspect", CType(1, Ingr.SP3D.Common.Middle.AspectID))>
    Public SimplePhysical As Ingr.SP3D.Common.Middle.AspectDefinition


    ''' <summary>
    ''' Returns a 4x4 placement: rotation from three Euler angles in radians, then the given
    ''' translation. It is declared without a return type, so it returns Object and each caller's
    ''' assignment converts it to Matrix4X4. Example: angles (0, 0, π) give rotz = 1 and the other
    ''' quaternion parts about 0, so indices 0 and 5 become -1 and index 10 becomes 1, which is a
    ''' half turn about Z that negates X and Y.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Ingr.SP3D.Common.Middle.Vector, ByVal eulerAngles As Ingr.SP3D.Common.Middle.Vector)
        ' Half-angle sines and cosines.
        Dim sinY As Double = Math.Sin(eulerAngles.Y / 2)
        Dim cosY As Double = Math.Cos(eulerAngles.Y / 2)
        Dim sinZ As Double = Math.Sin(eulerAngles.Z / 2)
        Dim cosZ = Math.Cos(eulerAngles.Z / 2)
        Dim sinX As Double = Math.Sin(eulerAngles.X / 2)
        Dim cosX As Double = Math.Cos(eulerAngles.X / 2)
        Dim cosYcosZ As Double = cosY * cosZ
        Dim sinYsinZ As Double = sinY * sinZ
        ' These four lines form the unit quaternion of a rotation about X first, then Y, then Z,
        ' so X is the innermost rotation; exchanging angles between axes changes the result
        ' whenever more than one angle is nonzero.
        Dim rotx As Double = sinX * cosYcosZ - cosX * sinYsinZ
        Dim roty As Double = cosX * sinY * cosZ + sinX * cosY * sinZ
        Dim rotz As Double = cosX * cosY * sinZ - sinX * sinY * cosZ
        Dim rotw As Double = cosX * cosYcosZ + sinX * sinYsinZ

        Dim m As New Ingr.SP3D.Common.Middle.Matrix4X4
        ' Standard quaternion-to-rotation expansion; indices 0–2, 4–6 and 8–10 each hold one
        ' rotated axis, and the 0 in each fourth slot keeps the matrix affine. Example: angles (0,
        ' -π/2, 0) give roty = -√2/2 and rotw = √2/2, so indices 0–2 become (0, 0, 1) and 8–10
        ' become (-1, 0, 0): local X turns onto +Z.
        m.SetIndexValue(0, rotw * rotw + rotx * rotx - roty * roty - rotz * rotz)
        m.SetIndexValue(1, 2 * rotx * roty + 2 * rotw * rotz)
        m.SetIndexValue(2, 2 * rotx * rotz - 2 * rotw * roty)
        m.SetIndexValue(3, 0)
        m.SetIndexValue(4, 2 * rotx * roty - 2 * rotw * rotz)
        m.SetIndexValue(5, rotw * rotw - rotx * rotx + roty * roty - rotz * rotz)
        m.SetIndexValue(6, 2 * roty * rotz + 2 * rotw * rotx)
        m.SetIndexValue(7, 0)
        m.SetIndexValue(8, 2 * rotx * rotz + 2 * rotw * roty)
        m.SetIndexValue(9, 2 * roty * rotz - 2 * rotw * rotx)
        m.SetIndexValue(10, rotw * rotw - rotx * rotx - roty * roty + rotz * rotz)
        m.SetIndexValue(11, 0)
        ' The translation goes into the last group of four and is not rotated by the angles, so
        ' every piece is rotated about its own local origin and then moved.
        m.SetIndexValue(12, translation.X)
        m.SetIndexValue(13, translation.Y)
        m.SetIndexValue(14, translation.Z)
        m.SetIndexValue(15, 1)

        GetTransformationMatrix = m

    End Function

    ''' <summary>
    ''' Rebuilds all physical solids from the current inputs. Each piece follows the same steps:
    ''' build a local matrix, multiply it inside its parent frames (clamp or head frame, then part
    ''' frame), create the primitive at the origin and Transform it into place. Any exception goes
    ''' to the caller unchanged.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            Dim oSGOHelper As New Ingr.SP3D.Common.Middle.Services.SymbolGeometryHelper
            Dim oGeom3d As Ingr.SP3D.Common.Middle.Geometry3d
            Dim oVector As Ingr.SP3D.Common.Middle.Vector
            Dim oVector2 As Ingr.SP3D.Common.Middle.Vector
            Dim oPort As Ingr.SP3D.Common.Middle.ControlPoint
            Dim oBusinessObject As Ingr.SP3D.Common.Middle.BusinessObject
            Dim oPositions As List(Of Ingr.SP3D.Common.Middle.Position)
            Dim oMatrix As Ingr.SP3D.Common.Middle.Matrix4X4 = New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim oMatrix2 As Ingr.SP3D.Common.Middle.Matrix4X4 = New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim oPartMatrix As Ingr.SP3D.Common.Middle.Matrix4X4 = New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim oClampMatrix1 As Ingr.SP3D.Common.Middle.Matrix4X4 = New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim oClampMatrix2 As Ingr.SP3D.Common.Middle.Matrix4X4 = New Ingr.SP3D.Common.Middle.Matrix4X4
            Dim oHematrix As Ingr.SP3D.Common.Middle.Matrix4X4 = New Ingr.SP3D.Common.Middle.Matrix4X4

            Dim oPgon As Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
            Dim oPgon2 As Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)

            ' Part frame shared by every piece and by the cable port. With the defaults it
            ' translates by (-0.0254, 0.0254 + 0.02032 - 0.1778 + 0.00508, -1.016) = (-0.0254,
            ' -0.127, -1.016) and does not rotate.
            oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value * 0.5, DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimClampL.Value + DimClampThk.Value, -DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            oPartMatrix = GetTransformationMatrix(oVector, oVector2)

            'Create the Adjustable Pole
            If DimAPLen.Value > 0 Then
                ' The adjustable pole starts where the bottom pole ends, DimBPLen up the pole
                ' axis.
                oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimBPLen.Value)
                ' -π/2 about Y turns local X onto +Z, so a primitive built along local X is stood
                ' upright along the pole axis.
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, -1.5707963267948966, 0)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                ' Part frame on the left so the local placement is applied first and then the
                ' whole piece is moved with the part frame.
                oMatrix = oPartMatrix * oMatrix

                ' Resetting the helper to identity means the cylinder is built in plain local
                ' coordinates; its only placement is the explicit Transform that follows.
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                ' Skipped entirely when DimAPLen is 0 or less, so an assembly with no adjustable
                ' pole has no AdjustablePole output.
                oGeom3d = oSGOHelper.CreateCylinder(OccurrenceConnection, DimAPDia.Value / 2, DimAPLen.Value)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("AdjustablePole") = oGeom3d
            End If

            'Create the Bottom Pole
            If DimBPLen.Value > 0 Then
                ' The bottom pole starts at the part frame origin, which is DimClOff1 below the
                ' first clamp.
                oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, -1.5707963267948966, 0)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oPartMatrix * oMatrix

                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                oGeom3d = oSGOHelper.CreateCylinder(OccurrenceConnection, DimBPDia.Value / 2, DimBPLen.Value)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("BottomPole") = oGeom3d
            End If

            ' First clamp frame: raised DimClOff1 along the pole and given a half turn about Z, so
            ' every clamp piece's local X and Y are negated relative to the part frame.
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix1 = GetTransformationMatrix(oVector, oVector2)

            'Create Angle Rod 1
            If (DimABar.Value + DimUBDia.Value * 2) / Math.Sin(0.7853981633974483) > 0 Then


                ' With the defaults the rod anchor lands at x = -0.0254 - 0.00254 = -0.02794 and y
                ' = -0.1778 - 0.00254 + 0.0254 + 0.0254 + 0.07112 = -0.05842 in the clamp frame,
                ' turned -π/4 about Z.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value / 2 - DimClampThk.Value / 2, -DimClampL.Value - DimClampThk.Value / 2 + DimBPDia.Value / 2 + DimUBDia.Value * 2.5 + (DimABar.Value + DimUBDia.Value * 2), 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, -0.7853981633974483)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix1 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                ' The length is the hypotenuse of a 45-degree triangle whose leg is DimABar +
                ' 2·DimUBDia; with the defaults 0.07112 / 0.70711 ≈ 0.1006. The guard above is
                ' positive exactly when that leg is positive.
                oGeom3d = oSGOHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, (DimABar.Value + DimUBDia.Value * 2) / Math.Sin(0.7853981633974483))
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("AngleRod1") = oGeom3d

            End If

            'Create Hex Nut Geometry
            If DimClampThk.Value > 0 Then


                ' The nut anchor sits DimClampThk beyond the pole surface in -X and on the +Y
                ' U-bolt line; with the defaults (-0.03048, 0.03048, 0).
                oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value / 2 - DimClampThk.Value, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                ' The half turn about Z sends local X to -X, so the nut's +X extrusion runs away
                ' from the pole rather than toward it.
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix1 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' Regular hexagon of corner radius DimUBDia in the local YZ plane: corners at (0,
                ' ±r) and (±r·sin(π/3), ±r/2), each exactly r from the centre. The first point is
                ' repeated at the end to close the outline.
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, -DimUBDia.Value))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -Math.Sin(1.0471975511965976) * DimUBDia.Value, -DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -Math.Sin(1.0471975511965976) * DimUBDia.Value, DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, DimUBDia.Value))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(1.0471975511965976) * DimUBDia.Value, DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(1.0471975511965976) * DimUBDia.Value, -DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, -DimUBDia.Value))

                ' Extrudes the closed hexagon DimClampThk along local X; the True argument asks
                ' for a capped solid. The same construction is repeated for each of the four nuts.
                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimClampThk.Value, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("HexNut1") = oGeom3d
            End If

            'Create Hex Nut Geometry
            If DimClampThk.Value > 0 Then


                ' Mirror of the first nut about Y, on the -Y U-bolt line at -(DimBPDia + DimUBDia)
                ' / 2.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value / 2 - DimClampThk.Value, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix1 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, -DimUBDia.Value))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -Math.Sin(1.0471975511965976) * DimUBDia.Value, -DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -Math.Sin(1.0471975511965976) * DimUBDia.Value, DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, DimUBDia.Value))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(1.0471975511965976) * DimUBDia.Value, DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(1.0471975511965976) * DimUBDia.Value, -DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, -DimUBDia.Value))

                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimClampThk.Value, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("HexNut2") = oGeom3d
            End If

            'Create Mount Plate Length Side
            If DimClampL.Value > 0 Then
                ' The plate's thickness axis becomes clamp X after the -π/2 turn, so with the
                ' defaults it spans x from -0.0254 to -0.03048: its inner face lies exactly on the
                ' pole radius.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-(DimBPDia.Value + DimClampThk.Value) / 2, DimBPDia.Value / 2 + DimUBDia.Value * 2, 0)
                ' -π/2 about Z sends local X to -Y, so the DimClampL extrusion runs from y =
                ' 0.04572 down to y = 0.04572 - 0.1778 = -0.13208 with the defaults.
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, -1.5707963267948966)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix1 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' Rectangle DimClampThk by DimClampH centred on the local origin in the YZ plane
                ' and closed by repeating its first corner.
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                ' Skipped when DimClampL is 0 or less, so the length plate and its second-clamp
                ' twin are dropped together.
                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimClampL.Value, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("MountPlateLength1") = oGeom3d
            End If

            'Create Mount Plate Width Side
            If DimClampW.Value > 0 Then
                ' With the defaults the width plate's thickness spans y from -0.13208 to -0.127,
                ' matching the far end of the length plate, so the two plates meet in an L.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 + DimClampThk.Value / 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix1 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                ' Not rotated, so it extrudes along +X by DimClampW: from x = -0.0254 to 0.0762
                ' with the defaults.
                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimClampW.Value, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("MountPlateWidth1") = oGeom3d
            End If

            Dim eightySix As Boolean = True


            ' Placed on the -Y U-bolt line, the same Y as the second leg, in the first clamp
            ' frame.
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            oMatrix = GetTransformationMatrix(oVector, oVector2)
            oMatrix = oClampMatrix1 * oMatrix
            oMatrix = oPartMatrix * oMatrix

            oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
            ' Bend radius (DimBPDia + DimUBDia) / 2 = 0.03048 and tube radius DimUBDia / 2 =
            ' 0.00508 with the defaults. Math.Round(180.0, 1) = 180 always holds, so the sweep
            ' passed is always the first literal, never Math.PI.
            oGeom3d = oSGOHelper.CreateCircularTorus(OccurrenceConnection, (DimBPDia.Value + DimUBDia.Value) / 2, DimUBDia.Value / 2, IIf(Math.Round(180.0, 1) = 180, 3.1433379828417873, Math.PI))
            oGeom3d.Transform(oMatrix)
            SimplePhysical.Outputs("Torus1") = oGeom3d


            'Create uBolt leg1
            If DimBPDia.Value / 2 + DimClampThk.Value * 6 > 0 Then
                ' First U-bolt leg, on the +Y line at (DimBPDia + DimUBDia) / 2, the same spacing
                ' as the torus bend radius and the nuts.
                oVector = New Ingr.SP3D.Common.Middle.Vector(0, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix1 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                ' Rod radius DimUBDia / 2; length DimBPDia / 2 + 6·DimClampThk, which is 0.0254 +
                ' 0.03048 = 0.05588 with the defaults.
                oGeom3d = oSGOHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("UboltLeg1") = oGeom3d
            End If


            'Create uBolt leg2
            If DimBPDia.Value / 2 + DimClampThk.Value * 6 > 0 Then
                ' Second U-bolt leg, mirrored onto the -Y line; the torus was placed at this same
                ' point.
                oVector = New Ingr.SP3D.Common.Middle.Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix1 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                oGeom3d = oSGOHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("UboltLeg2") = oGeom3d
            End If
            'Second Angle Rod
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff2.Value)
            ' Second clamp frame: identical to the first except for its height, so every piece
            ' from here to UboltLeg4 repeats the first clamp set one level higher.
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix2 = GetTransformationMatrix(oVector, oVector2)

            'Create Angle Rod 2
            If (DimABar.Value + DimUBDia.Value * 2) / Math.Sin(0.7853981633974483) > 0 Then


                ' Same value as the first angle rod's Y; the missing parentheses do not change the
                ' sum.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value / 2 - DimClampThk.Value / 2, -DimClampL.Value - DimClampThk.Value / 2 + DimBPDia.Value / 2 + DimUBDia.Value * 2.5 + DimABar.Value + DimUBDia.Value * 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, -0.7853981633974483)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                ' Only the clamp frame differs from the first rod; the local placement and the
                ' part frame are the same.
                oMatrix = oClampMatrix2 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                oGeom3d = oSGOHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, (DimABar.Value + DimUBDia.Value * 2) / Math.Sin(0.7853981633974483))
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("AngleRod2") = oGeom3d
            End If

            'Create Hex Nut Geometry
            If DimClampThk.Value > 0 Then


                ' Same anchor and hexagon as HexNut1, but placed through the second clamp frame.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value / 2 - DimClampThk.Value, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix2 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, -DimUBDia.Value))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -Math.Sin(1.0471975511965976) * DimUBDia.Value, -DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -Math.Sin(1.0471975511965976) * DimUBDia.Value, DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, DimUBDia.Value))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(1.0471975511965976) * DimUBDia.Value, DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(1.0471975511965976) * DimUBDia.Value, -DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, -DimUBDia.Value))

                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimClampThk.Value, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("HexNut3") = oGeom3d
            End If

            'Create Hex Nut Geometry
            If DimClampThk.Value > 0 Then


                ' Same as HexNut2, but placed through the second clamp frame.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value / 2 - DimClampThk.Value, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix2 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, -DimUBDia.Value))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -Math.Sin(1.0471975511965976) * DimUBDia.Value, -DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -Math.Sin(1.0471975511965976) * DimUBDia.Value, DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, DimUBDia.Value))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(1.0471975511965976) * DimUBDia.Value, DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, Math.Sin(1.0471975511965976) * DimUBDia.Value, -DimUBDia.Value / 2))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, 0, -DimUBDia.Value))

                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimClampThk.Value, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("HexNut4") = oGeom3d
            End If

            'Create Mount Plate Length Side
            If DimClampL.Value > 0 Then

                ' Same as MountPlateLength1, but placed through the second clamp frame.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-(DimBPDia.Value + DimClampThk.Value) / 2, DimBPDia.Value / 2 + DimUBDia.Value * 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, -1.5707963267948966)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix2 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimClampL.Value, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("MountPlateLength2") = oGeom3d
            End If

            'Create Mount Plate Width
            If DimClampW.Value > 0 Then

                ' Same as MountPlateWidth1, but placed through the second clamp frame.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value / 2, -DimClampL.Value + DimBPDia.Value / 2 + DimUBDia.Value * 2 + DimClampThk.Value / 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix2 * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimClampThk.Value / 2, -DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimClampThk.Value / 2, DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, DimClampH.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimClampThk.Value / 2, -DimClampH.Value / 2, False))

                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimClampW.Value, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("MountPlateWidth2") = oGeom3d

            End If


            Dim eightySix2 As Boolean = True


            ' Same torus as Torus1, but placed through the second clamp frame; like Torus1 it has
            ' no guard, so it is always output.
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            oMatrix = GetTransformationMatrix(oVector, oVector2)
            oMatrix = oClampMatrix2 * oMatrix
            oMatrix = oPartMatrix * oMatrix


            oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
            ' Same radii and sweep as Torus1; the rounding comparison again always picks the first
            ' literal.
            oGeom3d = oSGOHelper.CreateCircularTorus(OccurrenceConnection, (DimBPDia.Value + DimUBDia.Value) / 2, DimUBDia.Value / 2, IIf(Math.Round(180.0, 1) = 180, 3.1433379828417873, Math.PI))

            oGeom3d.Transform(oMatrix)
            SimplePhysical.Outputs("Torus2") = oGeom3d

            'Create uBolt leg1
            If DimBPDia.Value / 2 + DimClampThk.Value * 6 > 0 Then


                ' Same leg as UboltLeg1, but in the second clamp frame, stored as UboltLeg3.
                oVector = New Ingr.SP3D.Common.Middle.Vector(0, (DimBPDia.Value + DimUBDia.Value) / 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix2 * oMatrix

                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                oGeom3d = oSGOHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("UboltLeg3") = oGeom3d

            End If


            'Create uBolt leg2
            If DimBPDia.Value / 2 + DimClampThk.Value * 6 > 0 Then


                ' Same leg as UboltLeg2, but in the second clamp frame, stored as UboltLeg4.
                oVector = New Ingr.SP3D.Common.Middle.Vector(0, -(DimBPDia.Value + DimUBDia.Value) / 2, 0)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oClampMatrix2 * oMatrix

                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                oGeom3d = oSGOHelper.CreateCylinder(OccurrenceConnection, DimUBDia.Value / 2, DimBPDia.Value / 2 + DimClampThk.Value * 6)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("UboltLeg4") = oGeom3d
            End If

            'Create Head and Top Hat

            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            ' Head frame at the top of both poles (DimBPLen + DimAPLen above the part origin),
            ' turned DimPoleRot about the pole axis. With the defaults its Z relative to the part
            ' frame is 2.7432, which is 1.7272 after the part frame's -1.016 shift.
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimPoleRot.Value)
            ' Every head piece is chained through this matrix, so changing DimPoleRot turns the
            ' whole head group together.
            oHematrix = GetTransformationMatrix(oVector, oVector2)

            'Arm Lower (if there is no Top Hat, then there is no Arm Lower)

            If DimTopHat.Value Then


                ' The block is centred at half its own height, so its bottom face sits exactly on
                ' the top of the pole.
                oVector = New Ingr.SP3D.Common.Middle.Vector(-0.030607, 0, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oHematrix * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                ' Half-height is (DimTHatDep / 3 + DimTHatDep) / 2, so the block is 4/3·DimTHatDep
                ' tall: 0.06028 with the default 0.045212.
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimArmWid.Value / 2, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimArmWid.Value / 2, (DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimArmWid.Value / 2, -(DimTHatDep.Value / 3 + DimTHatDep.Value) / 2, False))

                ' Extruded 0.061214, twice 0.030607, from x = -0.030607, so the block is centred
                ' on the pole axis.
                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), 0.061214, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("ArmLower") = oGeom3d
            End If

            ' Arm pivot frame at the top of the lower block (4/3·DimTHatDep up) and 0.030607 back
            ' from the axis; the arm, head and hinges are all chained through it.
            oVector = New Ingr.SP3D.Common.Middle.Vector(-0.030607, 0, DimTHatDep.Value + DimTHatDep.Value / 3)
            ' The negated tilt is used as the Y Euler angle, so it rotates every piece that hangs
            ' from the pivot.
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, -DimTHatAngle.Value, 0)
            oMatrix2 = GetTransformationMatrix(oVector, oVector2)
            'Arm
            If DimHToPole.Value + 0.030607 > 0 And CBool(DimTopHat.Value) Then


                ' Lowered by half the arm depth so the arm's top face sits at the pivot height:
                ' its section spans 4/3·DimTHatDep - DimTHatDep = DimTHatDep / 3 up to
                ' 4/3·DimTHatDep, flush with the top of the lower block.
                oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, -DimTHatDep.Value / 2)
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oMatrix2 * oMatrix
                oMatrix = oHematrix * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimArmWid.Value / 2, -DimTHatDep.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimArmWid.Value / 2, -DimTHatDep.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, DimArmWid.Value / 2, DimTHatDep.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimArmWid.Value / 2, DimTHatDep.Value / 2, False))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0, -DimArmWid.Value / 2, -DimTHatDep.Value / 2, False))

                ' Extruded DimHToPole + 0.030607 from the pivot's x = -0.030607, so with no tilt
                ' the arm ends at x = DimHToPole (0.24765 with the defaults). Built only when this
                ' length is positive and DimTopHat is nonzero.
                oGeom3d = New Ingr.SP3D.Common.Middle.Projection3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.Vector(1, 0, 0), DimHToPole.Value + 0.030607, True)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("Arm") = oGeom3d

            End If
            'Head

            If DimTHatDep.Value > 0 And CBool(DimTopHat.Value) Then

                ' At the arm's far end in the pivot frame, which is DimHToPole from the pole axis
                ' when the tilt is 0.
                oVector = New Ingr.SP3D.Common.Middle.Vector(DimHToPole.Value + 0.030607, 0, 0)
                ' +π/2 about Y sends local X to -Z and local Z to +X, the opposite turn from the
                ' poles.
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 1.5707963267948966, 0)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oMatrix2 * oMatrix
                oMatrix = oHematrix * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)
                ' Radius DimHeadDia / 2 and length DimTHatDep; the And above evaluates both sides,
                ' but both are simple values.
                oGeom3d = oSGOHelper.CreateCylinder(OccurrenceConnection, DimHeadDia.Value / 2, DimTHatDep.Value)
                oGeom3d.Transform(oMatrix)
                SimplePhysical.Outputs("Hat") = oGeom3d
            End If

            ' DimTopHat is implicitly converted to Boolean, so any nonzero value enables both
            ' hinges.
            If DimTopHat.Value Then


                'Hinge Upper1
                oVector = New Ingr.SP3D.Common.Middle.Vector(DimHToPole.Value + 0.030607, DimHeadDia.Value / 2 * 0.99, DimTHatDep.Value / 4 - DimTHatDep.Value)
                ' The hinge is placed on the head's side at 99% of its radius and 3/4·DimTHatDep
                ' below the pivot, then given a quarter turn about Z.
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 1.5707963267948966)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oMatrix2 * oMatrix
                oMatrix = oHematrix * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                ' Outer closed section: 0.0254 wide in X, 0.00635 thick in Y starting at
                ' -DimTHatDep / 4, and lying at z = (DimTHatWid - DimHeadDia) / 2 + 1% of the head
                ' radius. With the defaults that z is 0.018288 + 0.001293 ≈ 0.01958.
                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, (-DimTHatDep.Value / 2) / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(-0.0127, (-DimTHatDep.Value / 2) / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(-0.0127, 0.00635 - DimTHatDep.Value / 2 / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, 0.00635 - DimTHatDep.Value / 2 / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, (-DimTHatDep.Value / 2) / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                ' Inner closed section at z = 0, the same width in X but spanning ±DimTHatDep / 4
                ' in Y, so the ruled solid tapers from full depth at z = 0 to a thin tab outward.
                oPgon2 = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, (-DimTHatDep.Value / 2) / 2, 0))
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(-0.0127, (-DimTHatDep.Value / 2) / 2, 0))
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(-0.0127, DimTHatDep.Value / 2 / 2, 0))
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, DimTHatDep.Value / 2 / 2, 0))
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, (-DimTHatDep.Value / 2) / 2, 0))


                ' Ruled surface joining the two closed line strings point by point; both have five
                ' points in matching order, which keeps corresponding corners paired.
                oGeom3d = New Ingr.SP3D.Common.Middle.Ruled3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.LineString3d(oPgon2), True)

                ' The extra matrix only permutes the local axes cyclically, so the profile built
                ' in X, Y, Z is reoriented before oMatrix places it.
                oGeom3d.Transform(oMatrix * New Ingr.SP3D.Common.Middle.Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
                SimplePhysical.Outputs("HingeUpper1") = oGeom3d
            End If

            If DimTopHat.Value Then

                'Hinge Upper2
                oVector = New Ingr.SP3D.Common.Middle.Vector(DimHToPole.Value + 0.030607, -(DimHeadDia.Value / 2) * 0.99, DimTHatDep.Value / 4 - DimTHatDep.Value)
                ' Mirror of the first hinge: negative Y offset and the opposite quarter turn about
                ' Z, with identical profiles.
                oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, -1.5707963267948966)
                oMatrix = GetTransformationMatrix(oVector, oVector2)
                oMatrix = oMatrix2 * oMatrix
                oMatrix = oHematrix * oMatrix
                oMatrix = oPartMatrix * oMatrix
                oSGOHelper.SetActiveMatrix(New Ingr.SP3D.Common.Middle.Matrix4X4)

                oPgon = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, (-DimTHatDep.Value / 2) / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(-0.0127, (-DimTHatDep.Value / 2) / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(-0.0127, 0.00635 - DimTHatDep.Value / 2 / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, 0.00635 - DimTHatDep.Value / 2 / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                oPgon.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, (-DimTHatDep.Value / 2) / 2, (DimTHatWid.Value - DimHeadDia.Value) / 2 + DimHeadDia.Value / 2 * 0.01))
                oPgon2 = New Collections.ObjectModel.Collection(Of Ingr.SP3D.Common.Middle.Position)
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, (-DimTHatDep.Value / 2) / 2, 0))
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(-0.0127, (-DimTHatDep.Value / 2) / 2, 0))
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(-0.0127, DimTHatDep.Value / 2 / 2, 0))
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, DimTHatDep.Value / 2 / 2, 0))
                oPgon2.Add(New Ingr.SP3D.Common.Middle.Position(0.0127, (-DimTHatDep.Value / 2) / 2, 0))

                oGeom3d = New Ingr.SP3D.Common.Middle.Ruled3d(New Ingr.SP3D.Common.Middle.LineString3d(oPgon), New Ingr.SP3D.Common.Middle.LineString3d(oPgon2), True)

                ' Same axis permutation as the first hinge, applied before the mirrored placement.
                oGeom3d.Transform(oMatrix * New Ingr.SP3D.Common.Middle.Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))

                SimplePhysical.Outputs("HingeUpper2") = oGeom3d

            End If

            oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value * 0.5, DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimClampL.Value + DimClampThk.Value, -DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            oPartMatrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix1 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff2.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimPoleRot.Value)
            oHematrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-0.030607, 0, DimTHatDep.Value + DimTHatDep.Value / 3)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, -DimTHatAngle.Value, 0)
            oMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value * 0.5, DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimClampL.Value + DimClampThk.Value, -DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            oPartMatrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix1 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff2.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimPoleRot.Value)
            oHematrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-0.030607, 0, DimTHatDep.Value + DimTHatDep.Value / 3)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, -DimTHatAngle.Value, 0)
            oMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value * 0.5, DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimClampL.Value + DimClampThk.Value, -DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            oPartMatrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix1 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff2.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimPoleRot.Value)
            oHematrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-0.030607, 0, DimTHatDep.Value + DimTHatDep.Value / 3)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, -DimTHatAngle.Value, 0)
            oMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value * 0.5, DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimClampL.Value + DimClampThk.Value, -DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            oPartMatrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix1 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff2.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimPoleRot.Value)
            oHematrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-0.030607, 0, DimTHatDep.Value + DimTHatDep.Value / 3)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, -DimTHatAngle.Value, 0)
            oMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value * 0.5, DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimClampL.Value + DimClampThk.Value, -DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            oPartMatrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix1 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff2.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimPoleRot.Value)
            oHematrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-0.030607, 0, DimTHatDep.Value + DimTHatDep.Value / 3)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, -DimTHatAngle.Value, 0)
            oMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value * 0.5, DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimClampL.Value + DimClampThk.Value, -DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, 0)
            oPartMatrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff1.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix1 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimClOff2.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, Math.PI)
            oClampMatrix2 = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimBPLen.Value + DimAPLen.Value)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, 0, DimPoleRot.Value)
            oHematrix = GetTransformationMatrix(oVector, oVector2)
            oVector = New Ingr.SP3D.Common.Middle.Vector(-0.030607, 0, DimTHatDep.Value + DimTHatDep.Value / 3)
            oVector2 = New Ingr.SP3D.Common.Middle.Vector(0, -DimTHatAngle.Value, 0)
            oMatrix2 = GetTransformationMatrix(oVector, oVector2)
        Catch ex As Exception
            ' Bare Throw rethrows the caught exception with its original stack trace, so the try
            ' block adds no handling.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs the output lifecycle for each assembly output: outputs the user deleted are left alone;
    ''' a missing output is created; an existing one is re-evaluated unless the user controls its
    ''' behavior. _equipment must be set first because the cable port methods read it.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must precede the output handling; CreateCablePort1 and EvaluateCablePort1 read the
            ' part number and matrix from this field.
            _equipment = Occurrence
            'Outputs

            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' Creation also evaluates, through the Create method's own call to
                ' EvaluateDatumPoint1.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    ' Re-positions an existing datum point each time the assembly is evaluated,
                    ' but not when the user controls its behavior.
                    Call EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' The output can be deleted on its own only while the user controls its behavior.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same lifecycle as the datum point, applied to the cable port.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    ' CreateCablePort1 also calls EvaluateCablePort1, so a new port is placed
                    ' right away.
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    Call EvaluateCablePort1(CablePort1.Output)
                End If
                ' The cable port can be deleted independently only while the user controls its
                ' behavior.
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' Called at the end of every evaluation with the occurrence.
            Call EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            ' Rethrows unchanged, so the caller sees the original failure.
            Throw
        End Try
    End Sub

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

    ''' <summary>
    ''' Creates cable port number 1 on the equipment, named with the equipment part's part number,
    ''' then places it by calling EvaluateCablePort1. It is only reached when CablePort1.Output is
    ''' Nothing.
    ''' </summary>
    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        'Cable Port
        Dim oCablePort1 As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        ' Runs before CreateCablePort1 is assigned below, so CablePort1.Output is still Nothing
        ' when it is read here.
        oCablePort1.PortConstraint.ReferenceGeometry = CablePort1.Output

        CreateCablePort1 = oCablePort1

        ' Places the new port straight away so it never exists without a location or direction.
        Call EvaluateCablePort1(CreateCablePort1)
    End Function

    ''' <summary>
    ''' Recomputes the port's location and direction from the current inputs and the equipment's
    ''' matrix, so it follows both dimension changes and moves of the equipment.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim oCablePort1 As Ingr.SP3D.Equipment.Middle.CablePort = businessObject

        oCablePort1.PortConstraint.PortPlacementType = CType(9, Ingr.SP3D.Equipment.Middle.PortPlacementType)
        ' Same translation as the part frame in ConstructOutputs; with the defaults (-0.0254,
        ' -0.127, -1.016), which is the foot of the bottom pole.
        Dim location As Ingr.SP3D.Common.Middle.Vector = New Ingr.SP3D.Common.Middle.Vector(-DimBPDia.Value * 0.5, DimBPDia.Value / 2 + DimUBDia.Value * 2 - DimClampL.Value + DimClampThk.Value, -DimClOff1.Value)
        ' +π/2 about Y sends local X to -Z, so the port's normal points straight down the pole
        ' axis before the equipment matrix is applied.
        Dim eulerAngles As Ingr.SP3D.Common.Middle.Vector = New Ingr.SP3D.Common.Middle.Vector(0, (Math.PI / 2), 0)
        ' The equipment matrix on the left places the local port frame into model coordinates, so
        ' the result is absolute, not relative to the equipment.
        Dim oMatrix As Ingr.SP3D.Common.Middle.Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(location, eulerAngles)

        ' Origin of the combined matrix, which is the part-frame point after the equipment's
        ' placement.
        oCablePort1.Location = oMatrix.Origin
        ' X axis of the combined matrix, which is the equipment's -Z direction in model
        ' coordinates.
        oCablePort1.NormalVector = oMatrix.XAxis

    End Sub

    ''' <summary>
    ''' Creates the datum shape named DatumPoint1 at the local origin, then positions it through
    ''' EvaluateDatumPoint1 so creation and re-evaluation use the same rule.
    ''' </summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim location As New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.0)
        ' The aspect and axis direction are passed as fixed enum values, and the location is the
        ' local origin.
        Dim oDatumPoint1 As Ingr.SP3D.Equipment.Middle.GenericShape = CreateDatumShape("DatumPoint1", CType(256, Ingr.SP3D.Common.Middle.AspectID), CType(0, Ingr.SP3D.Equipment.Middle.Services.AxisDirection), location, False)
        'Evaluate
        CreateDatumPoint1 = oDatumPoint1
        ' Positions the new shape at once so a newly created datum point and a re-evaluated one
        ' match.
        Call EvaluateDatumPoint1(CreateDatumPoint1)
    End Function
    ''' <summary>
    ''' Repositions the datum shape at the origin relative to its parent each time it is called;
    ''' unless the user controls its behavior, EvaluateAssembly calls it on every evaluation.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim oDatumPoint1 As Ingr.SP3D.Equipment.Middle.GenericShape = businessObject

        ' set position
        Dim location As New Ingr.SP3D.Common.Middle.Position(0.0, 0.0, 0.0)
        ' Placement is relative to the parent equipment, so the datum point stays at the
        ' equipment's origin as the equipment moves.
        SetChildPositonRelativeToParent(oDatumPoint1, location)

    End Sub


    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function

    'This evaluates the Weight and CoG

    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
        'does not calculate any weight or CoG values for this part
    End Sub
End Class
