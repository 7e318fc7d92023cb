' Builds a parametric equipment symbol from eleven size inputs, then maintains a datum point and
' six cable ports on each placed occurrence. ConstructOutputs turns the inputs into cylinders and
' extruded boxes, each placed by a matrix from GetTransformationMatrix (a translation plus three
' Euler angles), and stores them under fixed names in the physical aspect. EvaluateAssembly runs
' against a placed occurrence. It first caches that occurrence as Equipment in _equipment, then
' creates or refreshes the datum point and each cable port through a Create/Evaluate pair. Each
' port is placed in the equipment's frame with the same local offsets used for the conduit
' cylinders. The Dim inputs are read by both paths, and _equipment must be assigned before any
' cable-port method runs.
Option Strict Off
Option Explicit On
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
''' <summary>
''' ConstructOutputs writes a shape only when its size guard is positive, so the set of named
''' physical outputs can change with the input values. The VariableOutputs marker is kept next to
''' that behavior.
''' </summary>
<CacheOption(CType(4, CacheOptionType)), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class EBMXS
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Set at the start of each EvaluateAssembly pass and read by every cable-port method for its
    ''' part number and placement matrix. ConstructOutputs never touches it, so it is Nothing until
    ''' EvaluateAssembly has run.
    ''' </summary>
    Private _equipment As Equipment

    '''#Inputs
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' Each input attribute carries an index, a name, a display label and a default. The indices
    ''' run from 1 (the catalog part) to 12 in declaration order. The worked numbers in later
    ''' comments use these defaults, e.g. DimA = 0.561594 and DimE = 0.435102.
    ''' </summary>
    <InputDouble(2, "DimA", "A", 0.561594)> Public DimA As InputDouble
    <InputDouble(3, "DimB", "B", 0.405892)> Public DimB As InputDouble
    ''' <summary>
    ''' DimC is read only in combination with DimE: as C − E (0.023114 with defaults) for mount-box
    ''' widths, and as 2E − C (0.411988) for the enclosure profile height.
    ''' </summary>
    <InputDouble(4, "DimC", "C", 0.458216)> Public DimC As InputDouble
    ''' <summary>
    ''' Used only as the radius source for the second conduit, at half its value: 0.0127 with the
    ''' default.
    ''' </summary>
    <InputDouble(5, "DimControlDia", "Control Conduit Diameter", 0.0254)> Public DimControlDia As InputDouble
    ''' <summary>
    ''' DimD scales almost every X offset and extrusion length, so changing it moves the enclosure,
    ''' clamps and mounts together along X.
    ''' </summary>
    <InputDouble(6, "DimD", "D", 0.326644)> Public DimD As InputDouble
    ''' <summary>
    ''' Used only as the radius source for the third conduit, at half its value: 0.00635 with the
    ''' default.
    ''' </summary>
    <InputDouble(7, "DimDrainDia", "Breather/Drain Diameter", 0.0127)> Public DimDrainDia As InputDouble
    ''' <summary>
    ''' DimE sets the conduit lengths, the ±E/2 port and conduit Z offsets, and the −E shift of the
    ''' third and fourth mount groups. It also enters every clamp-box thickness.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.435102)> Public DimE As InputDouble
    ''' <summary>
    ''' DimF separates the mount groups in Y: groups 1 and 4 sit around +F/2 and groups 2 and 3
    ''' around −F/2.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.1524)> Public DimF As InputDouble
    ''' <summary>
    ''' Half of DimG is the first conduit's radius (0.0254), and a quarter of it is the
    ''' control-cylinder radius (0.0127).
    ''' </summary>
    <InputDouble(10, "DimG", "G", 0.0508)> Public DimG As InputDouble
    ''' <summary>
    ''' DimJ is the Y offset of the second and third conduits and ports (±0.079248). DimJ / 1.5
    ''' (0.052832) is the Y of the control cylinders.
    ''' </summary>
    <InputDouble(11, "DimJ", "J", 0.079248)> Public DimJ As InputDouble
    ''' <summary>
    ''' DimK is the X depth of the conduits and ports, at −K for the first two and −4K/3 for the
    ''' third.
    ''' </summary>
    <InputDouble(12, "DimK", "K", 0.076454)> Public DimK As InputDouble

    ''' <summary>
    ''' Output 1 is the datum point. CreateDatumPoint1 creates it, EvaluateDatumPoint1 refreshes it,
    ''' and EvaluateAssembly calls both.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagementAttribute("IJUADATUMSHAPE", CType(0, CustomPropertyStatus))>
    Public DatumPoint1 As AssemblyOutput

    ''' <summary>
    ''' Outputs 2 to 7 are the six cable ports, all with the same property attribute. Each one is
    ''' driven by its own CreateCablePortN/EvaluateCablePortN pair in EvaluateAssembly, and N
    ''' matches the port index passed to the CablePort constructor.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3"), CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort3 As AssemblyOutput
    <AssemblyOutput(5, "CablePort4"), CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort4 As AssemblyOutput
    <AssemblyOutput(6, "CablePort5"), CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort5 As AssemblyOutput
    <AssemblyOutput(7, "CablePort6"), CustomPropertyManagementAttribute("IJNOZZLEORIENTATION", CType(2, CustomPropertyStatus))>
    Public CablePort6 As AssemblyOutput

    ''' <summary>
    ''' The aspect whose Outputs collection receives every shape built in ConstructOutputs, keyed by
    ''' name. Reusing a key would replace the earlier shape, so each block writes a distinct name.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition

    '''#Outputs
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector) As Object
        ' Y is treated as heading, Z as attitude and X as bank. Each angle is halved because a
        ' rotation quaternion is built from the sine and cosine of half the angle.
        Dim sinHeading As Double = Math.Sin(eulerAngles.Y / 2.0)
        Dim sinAttitude As Double = Math.Sin(eulerAngles.Z / 2.0)
        Dim sinBank As Double = Math.Sin(eulerAngles.X / 2.0)

        Dim cosHeading As Double = Math.Cos(eulerAngles.Y / 2.0)
        Dim cosAttitude As Double = Math.Cos(eulerAngles.Z / 2.0)
        Dim cosBank As Double = Math.Cos(eulerAngles.X / 2.0)

        ' These two products are shared between the x and w terms below, which saves repeated
        ' multiplications.
        Dim cosHeadingCosAttitude As Double = cosHeading * cosAttitude
        Dim sinHeadingSinAttitude As Double = sinHeading * sinAttitude

        ' x, y, z and w form the quaternion of the combined rotation. Built from half-angle sines
        ' and cosines, it has unit length, so the matrix below is a pure rotation with no scaling.
        Dim x As Double = sinBank * cosHeadingCosAttitude - cosBank * sinHeadingSinAttitude
        Dim y As Double = cosBank * sinHeading * cosAttitude + sinBank * cosHeading * sinAttitude
        Dim z As Double = cosBank * cosHeading * sinAttitude - sinBank * sinHeading * cosAttitude
        Dim w As Double = cosBank * cosHeadingCosAttitude + sinBank * sinHeadingSinAttitude

        ' Taken from: https://stackoverflow.com/questions/1556260/convert-quaternion-rotation-to-rotation-matrix
        Dim xx As Double = x * x
        ' Pairwise products for converting the quaternion to a 3×3 rotation. Every rotation entry
        ' below is a sum of these and w².
        Dim xy As Double = x * y
        Dim xz As Double = x * z
        Dim xw As Double = x * w
        Dim yy As Double = y * y
        Dim yz As Double = y * z
        Dim yw As Double = y * w
        Dim zz As Double = z * z
        Dim zw As Double = z * w
        ' The rotation fills indices 0–2, 4–6 and 8–10. Indices 3, 7 and 11 are zero, the
        ' translation goes in 12–14, and index 15 is 1. With zero angles, x = y = z = 0 and w = 1,
        ' so the rotation part is the identity. Every "Base" matrix below that uses zero
        ' translation is therefore a no-op when multiplied in.
        Dim orientation As Matrix4X4 = New Matrix4X4()
        orientation.SetIndexValue(0, CDbl(w * w + xx - yy - zz))
        orientation.SetIndexValue(1, CDbl(2 * xy + 2 * w * z))
        orientation.SetIndexValue(2, CDbl(2 * xz - 2 * w * y))
        orientation.SetIndexValue(3, 0.0)

        ' Example for angles (0, π/2, 0): y = w = 0.7071 and x = z = 0. Indices 0–2 become (0, 0,
        ' −1), indices 4–6 become (0, 1, 0) and indices 8–10 become (1, 0, 0), a quarter turn
        ' about Y.
        orientation.SetIndexValue(4, CDbl(2 * xy - 2 * w * z))
        orientation.SetIndexValue(5, CDbl(w * w - xx + yy - zz))
        orientation.SetIndexValue(6, CDbl(2 * yz + 2 * w * x))
        orientation.SetIndexValue(7, 0.0)

        orientation.SetIndexValue(8, CDbl(2 * xz + 2 * w * y))
        orientation.SetIndexValue(9, CDbl(2 * yz - 2 * w * x))
        ' Example for angles (0, π, 0): y = 1 and w = 0. The diagonal becomes (−1, 1, −1), so
        ' local X and Z are reversed. The enclosure blocks rely on this.
        orientation.SetIndexValue(10, CDbl(w * w - xx - yy + zz))
        orientation.SetIndexValue(11, 0.0)

        ' The translation is written unchanged by the rotation. The offset is therefore expressed
        ' in the frame the matrix is later combined into, not in the rotated frame.
        orientation.SetIndexValue(12, translation.X)
        orientation.SetIndexValue(13, translation.Y)
        orientation.SetIndexValue(14, translation.Z)
        orientation.SetIndexValue(15, 1.0)

        ' The return type is Object. Callers assign the result into Matrix4X4 variables, which
        ' relies on Option Strict Off or on the explicit CType used in the port methods.
        Return orientation
    End Function

    ''' <summary>
    ''' Every shape follows the same steps: build a local matrix from offset and angles, premultiply
    ''' it by its group's base matrix, reset the helper, create the primitive, apply Transform, and
    ''' store it by name. The positive-size guards keep degenerate shapes out of the aspect. Any
    ''' exception is rethrown to the framework.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' A single helper is shared by every primitive in this method. That is why its active
            ' matrix is reset before each shape.
            Dim symbolGeometryHelper As New SymbolGeometryHelper

            ' These initial instances are replaced before use, because every later assignment
            ' comes from GetTransformationMatrix or a matrix product.
            Dim transformationMatrix1 As New Matrix4X4()
            Dim transformationMatrix2 As New Matrix4X4()
            Dim transformationMatBaseplatePoints As New Matrix4X4()
            Dim transformationMatCoverPoints As New Matrix4X4()
            Dim transformationMatControlPoints As New Matrix4X4()
            Dim transformationMatCylinderPoints As New Matrix4X4()
            Dim transformationMatMountPoints As New Matrix4X4()
            Dim transformationMatEnclosurePoints As New Matrix4X4()
            Dim transformationMatClampPoints As New Matrix4X4()
            ' Despite the names, these two hold vectors, an offset and Euler angles. They are
            ' overwritten before every GetTransformationMatrix call.
            Dim translationMatrix As Vector
            Dim angularMatrix As Vector

#Region "Clamp Bolt End Nubs"

            'Base
            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' Zero offset and zero angles give an identity base, so the products with it below
            ' leave each clamp matrix unchanged. Giving this base a nonzero offset would shift
            ' every clamp shape together.
            transformationMatBaseplatePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            ' Clamp Bolts
            If DimA.Value > 0 Then
                ' The bolt sits at X = −D/2 and Z = A/2 (−0.163322 and 0.280797 by default). It is
                ' turned a quarter turn about Y, and its length equals DimA, twice the Z offset.
                translationMatrix = New Vector(-DimD.Value * 0.5, 0, DimA.Value * 0.5)
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatBaseplatePoints * transformationMatrix1
                ' Resetting the active matrix stops a matrix set for an earlier shape from
                ' carrying over. The shape's placement then comes only from the Transform call
                ' that follows.
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Radius = D · 0.15 / 2 / 2 = 0.0375 · D, i.e. 0.01224915 with the default DimD.
                Dim myClampBolt1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimD.Value * 0.15) / 2 / 2, DimA.Value)

                myClampBolt1.Transform(transformationMatrix1)
                ' Storing into the aspect under a fixed key makes the shape a named output. If the
                ' guard above fails, the key is not written on this pass.
                SimplePhysical.Outputs("ClampBolt1") = myClampBolt1
            End If

            ' Clamp Bolts
            If DimB.Value > 0 Then
                ' The second bolt sits at Y = B/2 and is rotated −π/2 about Z, so it runs across
                ' the part in Y with length DimB instead of DimA.
                translationMatrix = New Vector(-DimD.Value / 2, DimB.Value / 2, 0)
                angularMatrix = New Vector(0, 0, -Math.PI / 2)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatBaseplatePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myClampBolt2 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimD.Value * 0.15) / 2 / 2, DimB.Value)

                myClampBolt2.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ClampBolt2") = myClampBolt2
            End If

            ' The guard is the same expression used as the extrusion length below: (0.9A − E)/2 +
            ' 0.025A. With defaults that is (0.5054346 − 0.435102)/2 + 0.01403985 = 0.04920615. It
            ' is positive only while E < 0.95A, so the clamp box disappears once DimE grows that
            ' large.
            If ((DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025) > 0 Then
                ' Placed at X = −0.525D and Z = A/2 − 0.025A = 0.475A (0.2667572 by default). The
                ' next block mirrors this to −0.475A with the opposite Y rotation.
                translationMatrix = New Vector(-DimD.Value * 0.525, 0, DimA.Value / 2 - DimA.Value * 0.025)
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatBaseplatePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' The five points lie in the local YZ plane (X = 0), and the last point repeats
                ' the first so the outline closes. The result is a 0.6B by 0.25D rectangle
                ' centered on the local origin.
                Dim clampBoxSPoints As New Collection(Of Position)
                clampBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
                clampBoxSPoints.Add(New Position(0, DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
                clampBoxSPoints.Add(New Position(0, DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
                clampBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
                clampBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))

                ' The closed rectangle is extruded along local X by the clamp thickness, so the
                ' box depth equals the guarded value above.
                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(clampBoxSPoints), New Vector(1, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ClampBox1") = myProjection
            End If

            If ((DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025) > 0 Then
                ' Mirror of the box above: Z = −0.475A and a −π/2 turn about Y, so both clamp
                ' boxes stand symmetrically about Z = 0.
                translationMatrix = New Vector(-DimD.Value * 0.525, 0, -DimA.Value / 2 + DimA.Value * 0.025)
                angularMatrix = New Vector(0, -Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatBaseplatePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim clampBoxSPoints As New Collection(Of Position)
                clampBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
                clampBoxSPoints.Add(New Position(0, DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))
                clampBoxSPoints.Add(New Position(0, DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
                clampBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, DimD.Value * 0.25 / 2, False))
                clampBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, -DimD.Value * 0.25 / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(clampBoxSPoints), New Vector(1, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ClampBox2") = myProjection
            End If

            ' These two boxes use 0.03A instead of 0.025A. The thickness with defaults is
            ' 0.0351663 + 0.01684782 = 0.05201412, and the guard holds while E < 0.96A.
            If ((DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03) > 0 Then
                ' Placed at Y = −B/2 + 0.025B = −0.475B and rotated about Z rather than Y, so this
                ' pair flanks the part in Y while the previous pair flanks it in Z.
                translationMatrix = New Vector(-DimD.Value * 0.525, -DimB.Value / 2 + DimB.Value * 0.025, 0)
                angularMatrix = New Vector(0, 0, Math.PI / 2)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatBaseplatePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim clampBoxSPoints As New Collection(Of Position)
                ' The profile axes are swapped relative to the first pair: 0.25D across local Y
                ' and 0.4A across local Z.
                clampBoxSPoints.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
                clampBoxSPoints.Add(New Position(0, DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
                clampBoxSPoints.Add(New Position(0, DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
                clampBoxSPoints.Add(New Position(0, -DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
                clampBoxSPoints.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(clampBoxSPoints), New Vector(1, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ClampBox3") = myProjection
            End If

            If ((DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03) > 0 Then
                ' Mirror of the previous block at Y = +0.475B with a −π/2 turn about Z.
                translationMatrix = New Vector(-DimD.Value * 0.525, DimB.Value / 2 - DimB.Value * 0.025, 0)
                angularMatrix = New Vector(0, 0, -Math.PI / 2)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatBaseplatePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim clampBoxSPoints As New Collection(Of Position)
                clampBoxSPoints.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
                clampBoxSPoints.Add(New Position(0, DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))
                clampBoxSPoints.Add(New Position(0, DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
                clampBoxSPoints.Add(New Position(0, -DimD.Value * 0.25 / 2, DimA.Value * 0.4 / 2, False))
                clampBoxSPoints.Add(New Position(0, -DimD.Value * 0.25 / 2, -DimA.Value * 0.4 / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(clampBoxSPoints), New Vector(1, 0, 0), (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.03, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ClampBox4") = myProjection
            End If

#End Region

#Region "Control Conduits"

            'Base
            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' Identity base for the conduits, like the clamp base. Both ConstructOutputs and the
            ' cable-port methods read the conduit offsets below, so changing one without the other
            ' separates a port from its conduit.
            transformationMatControlPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            ' Control Conduit 1 (Large)
            If DimE.Value > 0 Then
                ' (−K, 0, E/2) with a quarter turn about Y is the same placement
                ' EvaluateCablePort1 uses. With defaults this is (−0.076454, 0, 0.217551), and the
                ' conduit length DimE is twice the Z offset.
                translationMatrix = New Vector(-DimK.Value, 0, DimE.Value / 2)
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatControlPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Radius G/2 = 0.0254 with defaults, so this conduit is the widest of the three.
                Dim myCylinderB1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimG.Value / 2, DimE.Value)

                myCylinderB1.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ControlConduit1") = myCylinderB1
            End If

            ' Control Conduit 2 (Large)
            If DimE.Value > 0 Then
                ' Same as the first conduit but shifted to Y = +J (0.079248). This matches the
                ' local placement of the second cable port.
                translationMatrix = New Vector(-DimK.Value, DimJ.Value, DimE.Value / 2)
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatControlPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myCylinderB2 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimControlDia.Value / 2, DimE.Value)

                myCylinderB2.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ControlConduit2") = myCylinderB2
            End If

            ' Control Conduit 3 (Large)
            If DimE.Value > 0 Then
                ' X = −K − K/3 = −4K/3 (−0.10193867 by default) and Y = −J. This is the only
                ' conduit that sits deeper than −K, and the third cable port repeats this
                ' placement.
                translationMatrix = New Vector(-DimK.Value - DimK.Value / 3, -DimJ.Value, DimE.Value / 2)
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatControlPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myCylinderB3 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimDrainDia.Value / 2, DimE.Value)

                myCylinderB3.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ControlConduit3") = myCylinderB3
            End If

#End Region

#Region "Enclosure"

            'Base
            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' Identity base for the four control cylinders.
            transformationMatCylinderPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            ' Control Cylinder 1 (Large)
            If DimD.Value * 0.15 > 0 Then
                ' The four cylinders share X = −D and Y = J/1.5 (0.052832) and are stepped in Z by
                ' 0.06A. By default they sit at 0.05335143, 0.08704707, 0.12074271 and 0.15443835.
                ' Zero angles leave each cylinder on its own default axis.
                translationMatrix = New Vector(-DimD.Value, DimJ.Value / 1.5, DimA.Value * 0.095)
                angularMatrix = New Vector(0, 0, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatCylinderPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                ' Radius G/4 (0.0127) and height 0.15D (0.0489966). The guard on this height is
                ' what lets a zero DimD suppress all four cylinders.
                Dim myCylinderB1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimG.Value / 2 / 2, DimD.Value * 0.15)

                myCylinderB1.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ControlCylinder1") = myCylinderB1
            End If

            ' Control Cylinder 2 (Large)
            If DimD.Value * 0.15 > 0 Then
                translationMatrix = New Vector(-DimD.Value, DimJ.Value / 1.5, DimA.Value * 0.155)
                angularMatrix = New Vector(0, 0, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatCylinderPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myCylinderB1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimG.Value / 2 / 2, DimD.Value * 0.15)

                myCylinderB1.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ControlCylinder2") = myCylinderB1
            End If

            ' Control Cylinder 3 (Large)
            If DimD.Value * 0.15 > 0 Then
                translationMatrix = New Vector(-DimD.Value, DimJ.Value / 1.5, DimA.Value * 0.215)
                angularMatrix = New Vector(0, 0, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatCylinderPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myCylinderB1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimG.Value / 2 / 2, DimD.Value * 0.15)

                myCylinderB1.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ControlCylinder3") = myCylinderB1
            End If

            ' Control Cylinder 4 (Large)
            If DimD.Value * 0.15 > 0 Then
                ' The last step lands at 0.275A, the same 0.275·DimA used in every mount-box
                ' length below.
                translationMatrix = New Vector(-DimD.Value, DimJ.Value / 1.5, DimA.Value * 0.275)
                angularMatrix = New Vector(0, 0, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatCylinderPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myCylinderB1 As Geometry3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, DimG.Value / 2 / 2, DimD.Value * 0.15)

                myCylinderB1.Transform(transformationMatrix1)
                SimplePhysical.Outputs("ControlCylinder4") = myCylinderB1
            End If

            'Base
            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' Identity base for the enclosure boxes, their side fins and the trapezoidal cap.
            transformationMatEnclosurePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            ' Enclosure Box 1 (Large)
            If DimD.Value * 0.4 > 0 Then
                ' A half turn about Y reverses local X, so the box runs from X = −0.05D toward
                ' −0.45D. Boxes 2 and 3 and the cap then continue the chain: −0.45D to −0.6D,
                ' −0.6D to −0.8D, then the cap from −0.8D.
                translationMatrix = New Vector(-(DimD.Value * 0.05), 0, 0)
                angularMatrix = New Vector(0, Math.PI, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatEnclosurePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myEnclosureBoxSPoints As New Collection(Of Position)
                ' The profile height is E − (C − E) = 2E − C, which is 0.411988 with defaults,
                ' giving Z bounds of ±0.205994. A DimC larger than 2·DimE would flip the sign and
                ' swap the corners.
                myEnclosureBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))

                ' Length 0.4D (0.1306576) takes this box exactly from −0.05D to −0.45D.
                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myEnclosureBoxSPoints), New Vector(1, 0, 0), DimD.Value * 0.4, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("EnclosureBox1") = myProjection
            End If
            ' Enclosure Box 2 (Large)
            If DimD.Value * 0.15 > 0 Then
                translationMatrix = New Vector(-DimD.Value * 0.45, 0, 0)
                angularMatrix = New Vector(0, Math.PI, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatEnclosurePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myEnclosureBoxSPoints As New Collection(Of Position)
                ' Box 2 is the widest section: 0.8B by 0.9A, i.e. 0.3247136 by 0.5054346 with
                ' defaults.
                myEnclosureBoxSPoints.Add(New Position(0, -DimB.Value * 0.8 / 2, -DimA.Value * 0.9 / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, DimB.Value * 0.8 / 2, -DimA.Value * 0.9 / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, DimB.Value * 0.8 / 2, DimA.Value * 0.9 / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, -DimB.Value * 0.8 / 2, DimA.Value * 0.9 / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, -DimB.Value * 0.8 / 2, -DimA.Value * 0.9 / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myEnclosureBoxSPoints), New Vector(1, 0, 0), DimD.Value * 0.15, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("EnclosureBox2") = myProjection
            End If

            ' Enclosure Box 3 (Large)
            If DimD.Value * 0.2 > 0 Then
                ' Box 3 reuses box 1's profile but is only 0.2D long, ending where the cap begins
                ' at −0.8D.
                translationMatrix = New Vector(-DimD.Value * 0.6, 0, 0)
                angularMatrix = New Vector(0, Math.PI, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatEnclosurePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myEnclosureBoxSPoints As New Collection(Of Position)
                myEnclosureBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, (DimE.Value - (DimC.Value - DimE.Value)) / 2, False))
                myEnclosureBoxSPoints.Add(New Position(0, -DimB.Value * 0.6 / 2, -(DimE.Value - (DimC.Value - DimE.Value)) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myEnclosureBoxSPoints), New Vector(1, 0, 0), DimD.Value * 0.2, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("EnclosureBox3") = myProjection
            End If

            ' Enclosure Box 4 (Large)
            If DimA.Value * 0.1 > 0 Then
                ' X = −0.075D − 0.45D = −0.525D, matching the clamp boxes. Y = 0.0125B + 0.4B =
                ' 0.4125B. Z = 0.475A minus the clamp thickness, which is 0.280797 − 0.01403985 −
                ' 0.04920615 = 0.217551 by default.
                translationMatrix = New Vector(-DimD.Value * 0.15 / 2 - DimD.Value * 0.45, DimB.Value * 0.025 / 2 + DimB.Value * 0.8 / 2, DimA.Value / 2 - DimA.Value * 0.025 - ((DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025))
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatEnclosurePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myEnclosureBox4SPoints As New Collection(Of Position)
                ' The fin's half-width is B · 0.05 / 4 = 0.0125B. Centered at 0.4125B, it spans
                ' 0.4B to 0.425B in Y, flush against box 2's 0.4B side.
                myEnclosureBox4SPoints.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
                myEnclosureBox4SPoints.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
                myEnclosureBox4SPoints.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
                myEnclosureBox4SPoints.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
                myEnclosureBox4SPoints.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myEnclosureBox4SPoints), New Vector(1, 0, 0), DimA.Value * 0.1, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("EnclosureBox4") = myProjection
            End If

            ' Enclosure Box 5 (Large)
            If DimA.Value * 0.1 > 0 Then
                ' Mirror of box 4. The Z sum gives −0.280797 + 0.01403985 + 0.0351663 + 0.01403985
                ' = −0.217551 with defaults, and the Y rotation is negated.
                translationMatrix = New Vector(-DimD.Value * 0.15 / 2 - DimD.Value * 0.45, DimB.Value * 0.025 / 2 + DimB.Value * 0.8 / 2, -DimA.Value / 2 + DimA.Value * 0.025 + (DimA.Value * 0.9 - DimE.Value) / 2 + DimA.Value * 0.025)
                angularMatrix = New Vector(0, -Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatEnclosurePoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myEnclosureBox5SPoints As New Collection(Of Position)
                myEnclosureBox5SPoints.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
                myEnclosureBox5SPoints.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))
                myEnclosureBox5SPoints.Add(New Position(0, DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
                myEnclosureBox5SPoints.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, DimD.Value * 0.15 / 2, False))
                myEnclosureBox5SPoints.Add(New Position(0, -DimB.Value * 0.05 / 2 / 2, -DimD.Value * 0.15 / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myEnclosureBox5SPoints), New Vector(1, 0, 0), DimA.Value * 0.1, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("EnclosureBox5") = myProjection
            End If

            ' Enclose the Box with a truncated rectangular prism
            Dim isTrapDown As Boolean = True
            ' Unlike every shape above, the cap has no size guard, so it is created on every pass.
            ' It sits at X = −0.8D with the same half turn about Y as the enclosure boxes.
            translationMatrix = New Vector(-DimD.Value * 0.8, 0, 0)
            angularMatrix = New Vector(0, Math.PI, 0)
            transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

            transformationMatrix1 = transformationMatEnclosurePoints * transformationMatrix1
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

            ' The sizes shrink from the enclosure profile: 0.6B narrowing to 0.5B, and 2E − C
            ' narrowing to 95% of that, over a height of 0.05D (0.0163322).
            Dim myTruncPrism1 As Geometry3d = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, DimB.Value * 0.6, DimE.Value - (DimC.Value - DimE.Value), DimB.Value * 0.5, (DimE.Value - (DimC.Value - DimE.Value)) * 0.95, DimD.Value * 0.05, True)

            ' The extra constant matrix is a pure cyclic permutation of the three axes with no
            ' translation. It reorients the trapezoid's own frame before the enclosure placement
            ' applies, so the cap lines up with the X-extruded boxes.
            myTruncPrism1.Transform(transformationMatrix1 * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("TruncatedRectangularPrism1") = myTruncPrism1

#End Region

#Region "Mount"

            'Base
            translationMatrix = New Vector(-DimD.Value * 0.025, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' Mount group 1 base: a shift of −0.025D in X with no rotation. Groups 2–4 reuse the
            ' same X shift and add −F in Y, −E in Z, or both.
            transformationMatMountPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            ' Mount 1 (Large) Box 1
            If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
                ' Box 1 is centered at Y = F/2 − (C − E) (0.053086) and starts at Z = C/2
                ' (0.229108). Box 2 sits at F/2 + (C − E) (0.099314).
                translationMatrix = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2)
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount1BoxSPoints As New Collection(Of Position)
                ' The profile is (C − E) wide in local Y and 0.05D thick. A DimC smaller than DimE
                ' would give a negative width, with the corners in mirrored order.
                myMount1BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount1BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount1BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount1BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount1BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))

                ' Length C/2 − 0.275A is 0.229108 − 0.15443835 = 0.07466965 with defaults. Start
                ' minus length therefore equals 0.275A, the same end value box 3 reaches.
                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount1BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount1Box1") = myProjection
            End If
            ' Mount 1 (Large) Box 2
            If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
                translationMatrix = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2)
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount1BoxSPoints As New Collection(Of Position)
                myMount1BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount1BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount1BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount1BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount1BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount1BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount1Box2") = myProjection
            End If

            ' Mount 1 (Large) Box 3
            If DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
                ' Box 3 starts (C − E) lower in Z (0.205994) and is 3(C − E) wide (0.069342).
                ' Around Y = 0.0762 it spans 0.041529 to 0.110871, exactly the outer edges of
                ' boxes 1 and 2.
                translationMatrix = New Vector(0, DimF.Value / 2, DimC.Value / 2 - (DimC.Value - DimE.Value))
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount1BoxSPoints As New Collection(Of Position)
                myMount1BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))
                myMount1BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))
                myMount1BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
                myMount1BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
                myMount1BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))

                ' Its length is shorter by C − E (0.05155565), so 0.205994 − 0.05155565 =
                ' 0.15443835 = 0.275A, the same end value as boxes 1 and 2.
                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount1BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount1Box3") = myProjection
            End If
            ' Mount 2 (Large) Box 1
            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' Group 2 base adds −F in Y. Box 1 then lands at −F/2 − (C − E) = −0.099314, mirroring
            ' group 1's box 2 about Y = 0.
            transformationMatMountPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
                translationMatrix = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2)
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount2BoxSPoints As New Collection(Of Position)
                myMount2BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount2BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount2BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount2BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount2BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount2BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount2Box1") = myProjection
            End If
            ' Mount 2 (Large) Box 2
            If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
                translationMatrix = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2)
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount2BoxSPoints As New Collection(Of Position)
                myMount2BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount2BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount2BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount2BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount2BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount2BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount2Box2") = myProjection
            End If

            ' Mount 2 (Large) Box 3
            If DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
                translationMatrix = New Vector(0, DimF.Value / 2, DimC.Value / 2 - (DimC.Value - DimE.Value))
                angularMatrix = New Vector(0, Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount2BoxSPoints As New Collection(Of Position)
                myMount2BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))
                myMount2BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))
                myMount2BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
                myMount2BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
                myMount2BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount2BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount2Box3") = myProjection
            End If

            ' Mount 3 (Large) Box 1
            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            ' Group 3 base adds both −F and −E. The −π/2 rotation and the −(C − E) Z terms put box
            ' 1 at −E + C/2 − (C − E) = −C/2 (−0.229108), mirroring group 1 across Z = 0.
            transformationMatMountPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
                translationMatrix = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
                angularMatrix = New Vector(0, -Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount3BoxSPoints As New Collection(Of Position)
                myMount3BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount3BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount3BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount3BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount3BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount3BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount3Box1") = myProjection
            End If
            ' Mount 3 (Large) Box 2
            If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
                translationMatrix = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
                angularMatrix = New Vector(0, -Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount3BoxSPoints As New Collection(Of Position)
                myMount3BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount3BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount3BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount3BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount3BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount3BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount3Box2") = myProjection
            End If

            ' Mount 3 (Large) Box 3
            If DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
                ' Box 3 here uses Z = C/2, which becomes −E + C/2 = −0.205994 after the base. This
                ' mirrors group 1's box 3 at +0.205994.
                translationMatrix = New Vector(0, DimF.Value / 2, DimC.Value / 2)
                angularMatrix = New Vector(0, -Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount3BoxSPoints As New Collection(Of Position)
                myMount3BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))
                myMount3BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))
                myMount3BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
                myMount3BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
                myMount3BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount3BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount3Box3") = myProjection
            End If

            ' Mount 4 (Large) Box 1
            translationMatrix = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            ' Group 4 base keeps Y at 0 but adds −E in Z, so this group mirrors group 1 across Z
            ' the same way group 3 mirrors group 2.
            transformationMatMountPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
                translationMatrix = New Vector(0, DimF.Value / 2 - (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
                angularMatrix = New Vector(0, -Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount4BoxSPoints As New Collection(Of Position)
                myMount4BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount4BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount4BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount4BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount4BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount4BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount4Box1") = myProjection
            End If
            ' Mount 4 (Large) Box 2
            If DimC.Value / 2 - DimA.Value * 0.275 > 0 Then
                translationMatrix = New Vector(0, DimF.Value / 2 + (DimC.Value - DimE.Value), DimC.Value / 2 - (DimC.Value - DimE.Value))
                angularMatrix = New Vector(0, -Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount4BoxSPoints As New Collection(Of Position)
                myMount4BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount4BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))
                myMount4BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount4BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, DimD.Value * 0.05 / 2, False))
                myMount4BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount4BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275, True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount4Box2") = myProjection
            End If

            ' Mount 4 (Large) Box 3
            If DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value) > 0 Then
                translationMatrix = New Vector(0, DimF.Value / 2, DimC.Value / 2)
                angularMatrix = New Vector(0, -Math.PI / 2, 0)
                transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

                transformationMatrix1 = transformationMatMountPoints * transformationMatrix1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4())

                Dim myMount4BoxSPoints As New Collection(Of Position)
                myMount4BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))
                myMount4BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))
                myMount4BoxSPoints.Add(New Position(0, (DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
                myMount4BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, DimD.Value * 0.05 / 2, False))
                myMount4BoxSPoints.Add(New Position(0, -(DimC.Value - DimE.Value) * 3 / 2, -(DimD.Value * 0.05) / 2, False))

                Dim myProjection As Geometry3d = New Projection3d(New LineString3d(myMount4BoxSPoints), New Vector(1, 0, 0), DimC.Value / 2 - DimA.Value * 0.275 - (DimC.Value - DimE.Value), True)

                myProjection.Transform(transformationMatrix1)
                SimplePhysical.Outputs("Mount4Box3") = myProjection
            End If

#End Region

#Region "Mount Points"

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' Every matrix in this block uses zero Euler angles, so each is either an identity or
            ' a pure translation. The four nonzero offsets repeat the four mount-group bases
            ' above: (−0.025D, 0, 0), (−0.025D, −F, 0), (−0.025D, −F, −E) and (−0.025D, 0, −E).
            transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatBaseplatePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatCoverPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' This block stores group 1's offset in the mount matrix, group 2's in the control
            ' matrix, group 3's in the enclosure matrix and group 4's in the clamp matrix.
            transformationMatMountPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatControlPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatEnclosurePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatClampPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

#End Region

#Region "Cable Port locations"

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' Recomputes the same eight matrices from the same offsets as the block above. Nothing
            ' after this point adds shapes to the aspect.
            transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatBaseplatePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatCoverPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatMountPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatControlPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatEnclosurePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatClampPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

#End Region

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            ' Same assignments again, built from the same vectors as in the previous two blocks.
            transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatBaseplatePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatCoverPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatMountPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatControlPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatEnclosurePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatClampPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatBaseplatePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatCoverPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatMountPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatControlPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatEnclosurePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatClampPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatrix1 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatrix2 = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatBaseplatePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(0, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatCoverPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatMountPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, 0)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatControlPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, -DimF.Value, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatEnclosurePoints = GetTransformationMatrix(translationMatrix, angularMatrix)

            translationMatrix = New Vector(-DimD.Value * 0.025, 0, -DimE.Value)
            angularMatrix = New Vector(0, 0, 0)
            transformationMatClampPoints = GetTransformationMatrix(translationMatrix, angularMatrix)

        Catch ex As Exception
            ' A bare Throw rethrows the caught exception with its original stack trace.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs per occurrence and keeps the datum point and the six ports in step with the current
    ''' inputs. A missing output is created, an existing one is re-evaluated unless the user
    ''' controls it, and a user-deleted output is left alone. The weight/CG hook runs last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' This must come first, because every cable-port method reads _equipment. DirectCast
            ' throws InvalidCastException if the occurrence is not an Equipment, and the handler
            ' below rethrows it.
            _equipment = DirectCast(Occurrence, Equipment)

            ' DatumPoint1
            If DatumPoint1.HasBeenDeletedByUser = False Then
                ' A first pass, or one after the output was lost, goes through Create, which also
                ' evaluates. Later passes go through Evaluate alone.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    ' Check whether output is available and user controlled
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                        ' Re-evaluation happens only for outputs still under program control, so a
                        ' user's manual placement is not overwritten.
                        EvaluateDatumPoint1(DatumPoint1.Output)
                    End If
                End If
                ' Independent deletion is allowed exactly when the user controls the output's
                ' behavior. It is refreshed on each pass because that control can change between
                ' passes.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If


            ' CablePort1
            If CablePort1.HasBeenDeletedByUser = False Then
                If CablePort1.Output Is Nothing Then
                    ' Each cable port uses the same create / re-evaluate / deletion-flag pattern
                    ' as the datum point, one block per port.
                    CablePort1.Output = CreateCablePort1()
                Else
                    ' Check whether output is available and user controlled
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then
                        EvaluateCablePort1(CablePort1.Output)
                    End If
                End If
                ' This is set after creation as well, so a freshly created port also receives the
                ' flag on its first pass.
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If
            ' CablePort2
            If CablePort2.HasBeenDeletedByUser = False Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                Else
                    ' Check whether output is available and user controlled
                    If Not IsBehaviorControlledByUser(CablePort2.Output) Then
                        EvaluateCablePort2(CablePort2.Output)
                    End If
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            ' CablePort3
            If CablePort3.HasBeenDeletedByUser = False Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                Else
                    ' Check whether output is available and user controlled
                    If Not IsBehaviorControlledByUser(CablePort3.Output) Then
                        EvaluateCablePort3(CablePort3.Output)
                    End If
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If
            ' CablePort4
            If CablePort4.HasBeenDeletedByUser = False Then
                If CablePort4.Output Is Nothing Then
                    CablePort4.Output = CreateCablePort4()
                Else
                    ' Check whether output is available and user controlled
                    If Not IsBehaviorControlledByUser(CablePort4.Output) Then
                        EvaluateCablePort4(CablePort4.Output)
                    End If
                End If
                CablePort4.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort4.Output)
            End If
            ' CablePort5
            If CablePort5.HasBeenDeletedByUser = False Then
                If CablePort5.Output Is Nothing Then
                    CablePort5.Output = CreateCablePort5()
                Else
                    ' Check whether output is available and user controlled
                    If Not IsBehaviorControlledByUser(CablePort5.Output) Then
                        EvaluateCablePort5(CablePort5.Output)
                    End If
                End If
                CablePort5.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort5.Output)
            End If
            ' CablePort6
            If CablePort6.HasBeenDeletedByUser = False Then
                If CablePort6.Output Is Nothing Then
                    CablePort6.Output = CreateCablePort6()
                Else
                    ' Check whether output is available and user controlled
                    If Not IsBehaviorControlledByUser(CablePort6.Output) Then
                        EvaluateCablePort6(CablePort6.Output)
                    End If
                End If
                CablePort6.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort6.Output)
            End If
            ' Called after all outputs are processed, with the whole occurrence rather than a
            ' single output.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "Nozzle Outputs"

    Private Function CreateCablePort1() As BusinessObject
        ' The second argument is the port index and must match this port's number. Port N in this
        ' file is constructed with index N.
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim businessObject As BusinessObject = cablePort
        ' The new port is evaluated immediately, so it leaves creation with a location and normal
        ' already set.
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        ' DirectCast throws if the stored output is not a CablePort, for example if another object
        ' type was assigned to this output.
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType) ' Needs to be same as the exposed type

        ' This offset and rotation match ControlConduit1, so the port sits on that conduit in the
        ' equipment's local frame.
        Dim translationMatrix As New Vector(-DimK.Value, 0, DimE.Value / 2)
        Dim angularMatrix As New Vector(0, Math.PI / 2, 0)
        ' The local placement is combined with the equipment's own matrix to give world
        ' coordinates. With an identity equipment matrix, the origin is the local offset
        ' (−0.076454, 0, 0.217551).
        Dim assemblyPortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationMatrix, angularMatrix), Matrix4X4)

        ' Only the origin and X axis of the combined matrix are used. The quarter turn about Y is
        ' what sets the X axis, and with it the port normal.
        cablePort.Location = assemblyPortMatrix.Origin
        cablePort.NormalVector = assemblyPortMatrix.XAxis
    End Sub

    Private Function CreateCablePort2() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output

        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType) ' Needs to be same as the exposed type

        ' Matches ControlConduit2, shifted to Y = +J.
        Dim translationMatrix As New Vector(-DimK.Value, DimJ.Value, DimE.Value / 2)
        Dim angularMatrix As New Vector(0, Math.PI / 2, 0)
        Dim assemblyPortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationMatrix, angularMatrix), Matrix4X4)

        cablePort.Location = assemblyPortMatrix.Origin
        cablePort.NormalVector = assemblyPortMatrix.XAxis
    End Sub

    Private Function CreateCablePort3() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort3.Output

        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort3(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType) ' Needs to be same as the exposed type

        ' Matches ControlConduit3, at X = −4K/3 and Y = −J.
        Dim translationMatrix As New Vector(-DimK.Value - DimK.Value / 3, -DimJ.Value, DimE.Value / 2)
        Dim angularMatrix As New Vector(0, Math.PI / 2, 0)
        Dim assemblyPortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationMatrix, angularMatrix), Matrix4X4)

        cablePort.Location = assemblyPortMatrix.Origin
        cablePort.NormalVector = assemblyPortMatrix.XAxis
    End Sub

    Private Function CreateCablePort4() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 4, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort4.Output

        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort4(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort4(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType) ' Needs to be same as the exposed type

        ' Mirror of port 1 at Z = −E/2 (−0.217551) with the same rotation. ConstructOutputs draws
        ' no conduit at this position.
        Dim translationMatrix As New Vector(-DimK.Value, 0, -DimE.Value / 2)
        Dim angularMatrix As New Vector(0, Math.PI / 2, 0)
        Dim assemblyPortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationMatrix, angularMatrix), Matrix4X4)

        cablePort.Location = assemblyPortMatrix.Origin
        cablePort.NormalVector = assemblyPortMatrix.XAxis
    End Sub

    Private Function CreateCablePort5() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 5, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort5.Output

        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort5(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort5(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType) ' Needs to be same as the exposed type

        ' Mirror of port 2 at Z = −E/2.
        Dim translationMatrix As New Vector(-DimK.Value, DimJ.Value, -DimE.Value / 2)
        Dim angularMatrix As New Vector(0, Math.PI / 2, 0)
        Dim assemblyPortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationMatrix, angularMatrix), Matrix4X4)

        cablePort.Location = assemblyPortMatrix.Origin
        cablePort.NormalVector = assemblyPortMatrix.XAxis
    End Sub

    Private Function CreateCablePort6() As BusinessObject
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 6, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort6.Output

        Dim businessObject As BusinessObject = cablePort
        EvaluateCablePort6(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateCablePort6(ByVal businessObject As BusinessObject)
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)
        cablePort.PortConstraint.PortPlacementType = CType(9, PortPlacementType) ' Needs to be same as the exposed type

        ' Mirror of port 3 at Z = −E/2.
        Dim translationMatrix As New Vector(-DimK.Value - DimK.Value / 3, -DimJ.Value, -DimE.Value / 2)
        Dim angularMatrix As New Vector(0, Math.PI / 2, 0)
        Dim assemblyPortMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translationMatrix, angularMatrix), Matrix4X4)

        cablePort.Location = assemblyPortMatrix.Origin
        cablePort.NormalVector = assemblyPortMatrix.XAxis
    End Sub

    ''' <summary>
    ''' A plain record built by copying fields from a PipePortDef. The only logic is the
    ''' termination-class test that decides two derived values.
    ''' </summary>
    Private Class PipingPort
        Public Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard
            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are copied only when TerminationClass is 5. For
            ' any other class both are zero, while the raw fields they come from are still copied
            ' unchanged below.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If
            ' FlowDirection is converted with CInt and then widened into a Long field.
            FlowDirection = CInt(pipePortDef.FlowDirection)
            ID = pipePortDef.Id
            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' Only the size and unit text of the NPD are kept, as two separate fields.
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
    End Class

#End Region

#Region "Aspect Outputs"

    ''' <summary>
    ''' Creates the datum shape at the local origin with fixed aspect and axis values, then
    ''' evaluates it at once so it is placed on creation.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim genericPosition As New Position(0, 0, 0)
        Dim datumPoint As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), CType(0, AxisDirection), genericPosition, False)
        Dim businessObject As BusinessObject = datumPoint
        EvaluateDatumPoint1(businessObject)
        Return businessObject
    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim datumPoint As GenericShape = DirectCast(businessObject, GenericShape)
        Dim position As New Position(0, 0, 0)
        ' Every evaluation pins the datum to the parent's origin, so a program-controlled datum
        ' point always returns to (0, 0, 0) relative to the equipment.
        SetChildPositonRelativeToParent(datumPoint, position)
    End Sub

#End Region

#Region "Custom Local Functions"

    ''' <summary>
    ''' Thin wrapper over Math.Atan. The result is in radians, between −π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function

#End Region

#Region "Custom WeightCG"
    ''' <summary>
    ''' Runs at the end of every EvaluateAssembly pass with the occurrence. Since the body is empty,
    ''' this class assigns no weight or center of gravity itself.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
        'This is optional. This is being called from the Equipments behaviour, can be used to assign CG values to the equipment.
    End Sub
#End Region

End Class
