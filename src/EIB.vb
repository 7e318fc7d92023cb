' Builds a parametric equipment assembly symbol whose physical shape and ports are driven by eight
' dimension inputs. ConstructOutputs builds the physical aspect from extruded rectangles,
' trapezoid prisms and cylinders. Each shape is placed by a matrix from GetTransformationMatrix,
' which turns a translation and three Euler angles into a 4×4 rotation-plus-translation matrix.
' EvaluateAssembly then creates or re-evaluates the datum point and the two cable ports. It first
' stores the occurrence in _equipment, which the port methods read for the part number and the
' equipment placement matrix. The cable ports use the same offsets as the conduit cylinder (DimFF
' and ±DimBB × 0.825 / 2), so one set of inputs moves geometry and ports together.
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' EIB equipment assembly symbol
''' </summary>
''' <remarks>
''' While other Inputs may exist in the base class, all inputs that you choose have to be Evaluated!
''' </remarks>
<CacheOption(CacheOptionType.CheckExternalDimensions)> <VariableOutputs()> <SymbolVersion("1.0.0.0")>
Public Class EIB : Inherits EquipmentAssemblyDefinition : Implements ICustomWeightCG

    ''' <summary>
    ''' Holds the occurrence cast to Equipment. It is assigned at the start of EvaluateAssembly and
    ''' read by the cable port methods for the part number and placement matrix, so those methods
    ''' must run only after that assignment.
    ''' </summary>
    Private _equipment As Equipment
    ''' <summary>
    ''' Input index 1; the dimension inputs below take indices 2 to 9.
    ''' </summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    '***************************************************************************************************************
    '   Added code: 12-12-17
    '***************************************************************************************************************
    'Define input parameters
    <InputDouble(2, "DimAA", "aa", 0.265938)>
    Public DimAA As InputDouble
    ''' <summary>
    ''' DimAA and DimBB set the two in-plane sizes of the lid, base boxes, prisms and face plate,
    ''' which are the Y and Z extents of their sketches. DimBB also sets the conduit length as DimBB
    ''' × 0.825.
    ''' </summary>
    <InputDouble(3, "DimBB", "bb", 0.316738)>
    Public DimBB As InputDouble
    ''' <summary>
    ''' Used for the bolt cylinders with radius DimBoltDia / 2, 0.005588 at the default. Tripled, it
    ''' also sets the clasp box half-width and mount cylinder radius of 1.5 × DimBoltDia, 0.016764
    ''' at the default.
    ''' </summary>
    <InputDouble(4, "DimBoltDia", "Mounting Holes", 0.011176)>
    Public DimBoltDia As InputDouble
    ''' <summary>
    ''' Sets the radius of the conduit and switch cylinders (DimConDia / 2, 0.01905 at the default)
    ''' and the half-depth of the switch box sketch.
    ''' </summary>
    <InputDouble(5, "DimConDia", "Control Conduit Diameter", 0.0381)>
    Public DimConDia As InputDouble
    ''' <summary>
    ''' Offset of the conduit cylinder and of both cable ports along -X; with the default 0.06985
    ''' the port origins sit at local x = -0.06985.
    ''' </summary>
    <InputDouble(6, "DimFF", "ff", 0.06985)>
    Public DimFF As InputDouble
    ''' <summary>
    ''' Only the bolt and clasp layout uses DimXX. It offsets each set by DimXX / 2 in Z and sets
    ''' the clasp box extrusion to 0.2 × DimXX, 0.0565404 at the default.
    ''' </summary>
    <InputDouble(7, "DimXX", "xx", 0.282702)>
    Public DimXX As InputDouble
    ''' <summary>
    ''' Shifts the bolt sets, by -DimYY / 2 locally and by DimYY in two of the group matrices. It
    ''' also shifts the switch name plate group, by DimYY / 3 for the group and DimYY / 4 for the
    ''' switch box.
    ''' </summary>
    <InputDouble(8, "DimYY", "yy", 0.127)>
    Public DimYY As InputDouble
    ''' <summary>
    ''' Overall depth along X: most X offsets and extrusion depths are fractions of it. Guards of
    ''' the form DimZZ.Value * k &gt; 0 with positive k amount to DimZZ &gt; 0, so a zero or
    ''' negative DimZZ skips each such guarded shape.
    ''' </summary>
    <InputDouble(9, "DimZZ", "zz", 0.19431)>
    Public DimZZ As InputDouble

    'Define object
    'Datum point
    <AssemblyOutput(1, "DatumPoint1")> <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.CS_Default)> Public DatumPoint1 As AssemblyOutput
    ' hole a
    <AssemblyOutput(2, "CablePort1")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CS_ShowRemove)> Public CablePort1 As AssemblyOutput
    ' hole b
    <AssemblyOutput(3, "CablePort2")> <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.CS_ShowRemove)> Public CablePort2 As AssemblyOutput

    ' Define EIB physical aspect
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition
    ''' <summary>
    ''' Parameterless constructor with no setup; all state comes from the attributed fields.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Builds a quaternion from half-angles, with Y feeding sa/ca, Z feeding sb/cb and X feeding
    ''' sg/cg. It expands the quaternion into the rotation entries 0–2, 4–6 and 8–10, puts the
    ''' translation in entries 12–14 and sets entry 15 to 1. No return type is declared, so the
    ''' result is Object and callers convert it to Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector)

        ' Worked case: angles (0, π, 0) give sa = 1, ca = 0, sb = sg = 0 and cb = cg = 1, so q1 =
        ' 1 and q0 = q2 = q3 = 0. The diagonal then becomes -1, 1, -1 with every other rotation
        ' entry 0, a half turn about Y that flips X and Z. All-zero angles give q3 = 1 and the
        ' identity.
        Dim sa = Math.Sin(eulerAngles.Y / 2)
        Dim ca = Math.Cos(eulerAngles.Y / 2)
        Dim sb = Math.Sin(eulerAngles.Z / 2)
        Dim cb = Math.Cos(eulerAngles.Z / 2)
        Dim sg = Math.Sin(eulerAngles.X / 2)
        Dim cg = Math.Cos(eulerAngles.X / 2)

        ' t1 and t2 are shared products reused by both q0 and q3. The q formulas fix how the three
        ' half-angle rotations combine, so swapping which angle feeds sa, sb or sg changes every
        ' placement built here.
        Dim t1 = ca * cb
        Dim t2 = sa * sb
        Dim q0 = sg * t1 - cg * t2
        Dim q1 = cg * sa * cb + sg * ca * sb
        Dim q2 = cg * ca * sb - sg * sa * cb
        Dim q3 = cg * t1 + sg * t2

        Dim transformationMatrix As New Matrix4X4
        ' Entries 0–2, 4–6 and 8–10 hold the rotation in three groups of three. Entries 3, 7 and
        ' 11 stay 0, keeping the matrix affine.
        transformationMatrix.SetIndexValue(0, q3 * q3 + q0 * q0 - q1 * q1 - q2 * q2)
        transformationMatrix.SetIndexValue(1, 2 * q0 * q1 + 2 * q3 * q2)
        transformationMatrix.SetIndexValue(2, 2 * q0 * q2 - 2 * q3 * q1)
        transformationMatrix.SetIndexValue(3, 0)

        transformationMatrix.SetIndexValue(4, 2 * q0 * q1 - 2 * q3 * q2)
        transformationMatrix.SetIndexValue(5, q3 * q3 - q0 * q0 + q1 * q1 - q2 * q2)
        transformationMatrix.SetIndexValue(6, 2 * q1 * q2 + 2 * q3 * q0)
        transformationMatrix.SetIndexValue(7, 0)

        transformationMatrix.SetIndexValue(8, 2 * q0 * q2 + 2 * q3 * q1)
        transformationMatrix.SetIndexValue(9, 2 * q1 * q2 - 2 * q3 * q0)
        transformationMatrix.SetIndexValue(10, q3 * q3 - q0 * q0 - q1 * q1 + q2 * q2)
        transformationMatrix.SetIndexValue(11, 0)

        ' The translation sits in entries 12–14 of the same matrix, so it is applied as an offset
        ' and is not itself turned by the angles passed in.
        transformationMatrix.SetIndexValue(12, translation.X)
        transformationMatrix.SetIndexValue(13, translation.Y)
        transformationMatrix.SetIndexValue(14, translation.Z)
        transformationMatrix.SetIndexValue(15, 1)

        Return transformationMatrix

    End Function

    ''' <summary>
    ''' Builds each physical-aspect shape in one pass. Each block picks a translation and Euler
    ''' angles, turns them into a matrix, creates a primitive around the local origin, transforms it
    ''' into place and stores it under a fixed output name. Blocks guarded by a positive-size test
    ''' leave their output unassigned when that size is zero or negative.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try
            ' The helper creates the cylinders and trapezoid prisms against the occurrence
            ' connection; the rectangular boxes are built directly as Projection3d extrusions.
            Dim helper As New SymbolGeometryHelper

            Dim workingGeometry, workingSketch As Geometry3d
            Dim rotmat As Matrix4X4
            ' These matrices are reassigned block by block. Each block computes its own
            ' finalTransMat before calling Transform, since a value left over from the previous
            ' block would misplace the shape.
            Dim finalTransMat As New Matrix4X4
            Dim postrans As New Matrix4X4
            Dim rotSwitchBody As New Matrix4X4
            Dim rotSwitchBody1 As New Matrix4X4
            Dim rotSwitchBody2 As New Matrix4X4
            Dim rotSwitchBody3 As New Matrix4X4
            Dim rotSwitchNamePlate As New Matrix4X4
            Dim translation, eulerAngles As Vector
            Dim BoxPoints As Collection(Of Position)

            'sketch the EIB geometry based on the input dimensions

            'initial transform of the apparatus point
            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            ' Zero translation and zero angles give the identity (q3 = 1), so postrans * rotmat
            ' below equals rotmat and the body shapes are placed by rotmat alone.
            postrans = GetTransformationMatrix(translation, eulerAngles)

            '-------LID-------
            'if height > 0 create left face of lid
            If DimZZ.Value * 0.15 > 0 Then
                'translate points to origin of primary box machine instance
                translation = New Vector((-DimZZ.Value) * 0.6, 0, 0)
                ' The half turn about Y has diagonal -1, 1, -1, so the local +X extrusion points
                ' along -X after transforming. At DimZZ = 0.19431 the lid starts at x = -0.116586
                ' and is 0.0291465 thick.
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = postrans * rotmat
                ' Each shape starts from a fresh active matrix; its placement is applied
                ' afterwards by the explicit Transform call.
                helper.SetActiveMatrix(New Matrix4X4())

                BoxPoints = New Collection(Of Position)()
                ' Closed rectangle in the X = 0 plane, with five points whose last repeats the
                ' first. It spans ±DimAA / 2 in Y and ±DimBB / 2 in Z, which is ±0.132969 by
                ' ±0.158369 at the defaults.
                BoxPoints.Add(New Position(0, -DimAA.Value / 2, (-DimBB.Value / 2), False))
                BoxPoints.Add(New Position(0, DimAA.Value / 2, (-DimBB.Value / 2), False))
                BoxPoints.Add(New Position(0, DimAA.Value / 2, (DimBB.Value / 2), False))
                BoxPoints.Add(New Position(0, (-DimAA.Value / 2), (DimBB.Value / 2), False))
                BoxPoints.Add(New Position(0, (-DimAA.Value / 2), (-DimBB.Value / 2), False))


                ' Extrudes the rectangle along local +X by 0.15 × DimZZ. The solid is built at the
                ' origin and only then transformed.
                workingSketch = New Projection3d(New LineString3d(BoxPoints), New Vector(1, 0, 0), DimZZ.Value * 0.15, True)

                workingSketch.Transform(finalTransMat)
                SimplePhysical.Outputs("BodyBox2") = workingSketch
            End If

            '-------BASE-------
            'create front base box
            If (DimZZ.Value * 0.2) > 0 Then
                ' The front and back base boxes differ only in the sign of the Z offset. At the
                ' defaults the translation is x = -0.6 × DimZZ + 0.025 × DimZZ = -0.11172825 and y
                ' = DimAA / 2 = 0.132969. Here z = +0.3 × DimBB = 0.0950214, and the back box uses
                ' -0.3 × DimBB, so the pair is symmetric about z = 0.
                translation = New Vector(((-DimZZ.Value) * 0.6) + DimZZ.Value * 0.025, DimAA.Value / 2, (-DimBB.Value * 0.2 / 2 + DimBB.Value * 0.8 / 2))
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = postrans * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                BoxPoints = New Collection(Of Position)()
                ' Smaller rectangle of ±0.05 × DimAA in Y by ±0.1 × DimBB in Z (±0.0132969 by
                ' ±0.0316738), extruded 0.2 × DimZZ (0.038862).
                BoxPoints.Add(New Position(0, (-DimAA.Value * 0.1 / 2), (-DimBB.Value * 0.2 / 2), False))
                BoxPoints.Add(New Position(0, DimAA.Value * 0.1 / 2, (-DimBB.Value * 0.2 / 2), False))
                BoxPoints.Add(New Position(0, DimAA.Value * 0.1 / 2, (DimBB.Value * 0.2 / 2), False))
                BoxPoints.Add(New Position(0, (-DimAA.Value * 0.1) / 2, (DimBB.Value * 0.2) / 2, False))
                BoxPoints.Add(New Position(0, (-DimAA.Value * 0.1) / 2, (-DimBB.Value * 0.2) / 2, False))

                workingSketch = New Projection3d(New LineString3d(BoxPoints), New Vector(1, 0, 0), DimZZ.Value * 0.2, True)

                workingSketch.Transform(finalTransMat)
                SimplePhysical.Outputs("BodyBox3") = workingSketch
            End If

            'create back base box
            If (DimZZ.Value * 0.2) > 0 Then
                ' Only the sign of the 0.3 × DimBB Z term differs from the front box; edit both
                ' boxes together to keep the base symmetric.
                translation = New Vector(((-DimZZ.Value) * 0.6 + DimZZ.Value * 0.025), DimAA.Value / 2, DimBB.Value * 0.2 / 2 - DimBB.Value * 0.8 / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = postrans * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                BoxPoints = New Collection(Of Position)()
                BoxPoints.Add(New Position(0, (-DimAA.Value * 0.1 / 2), (-DimBB.Value * 0.2 / 2), False))
                BoxPoints.Add(New Position(0, DimAA.Value * 0.1 / 2, (-DimBB.Value * 0.2 / 2), False))
                BoxPoints.Add(New Position(0, DimAA.Value * 0.1 / 2, (DimBB.Value * 0.2 / 2), False))
                BoxPoints.Add(New Position(0, (-DimAA.Value * 0.1) / 2, (DimBB.Value * 0.2) / 2, False))
                BoxPoints.Add(New Position(0, (-DimAA.Value * 0.1) / 2, (-DimBB.Value * 0.2) / 2, False))

                workingSketch = New Projection3d(New LineString3d(BoxPoints), New Vector(1, 0, 0), DimZZ.Value * 0.2, True)

                workingSketch.Transform(finalTransMat)
                SimplePhysical.Outputs("BodyBox4") = workingSketch
            End If

            '-------Create Left Horizontal Prism Bodies-------
            Dim condition4 As Boolean = True

            ' The two prisms have no size guard, so they are requested for every DimZZ value,
            ' including zero.
            translation = New Vector(((-DimZZ.Value) * 0.05), 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotmat = GetTransformationMatrix(translation, eulerAngles)
            finalTransMat = postrans * rotmat
            helper.SetActiveMatrix(New Matrix4X4())
            ' Trapezoid sized 0.7 × DimAA by 0.7 × DimBB for the first pair of arguments and 0.8 ×
            ' DimAA by 0.8 × DimBB for the second, 0.1 × DimZZ tall. The right-hand prism uses 0.8
            ' then 0.75, so each prism has one 0.8 × DimAA by 0.8 × DimBB end, the same size as
            ' the face plate rectangle.
            workingGeometry = helper.CreateTrapezoid(MyBase.OccurrenceConnection, DimAA.Value * 0.7, DimBB.Value * 0.7, DimAA.Value * 0.8, DimBB.Value * 0.8, DimZZ.Value * 0.1, True)
            ' The constant matrix holds only a cyclic swap of the three axes, with rows (0,1,0),
            ' (0,0,1), (1,0,0) and no translation. It is combined with finalTransMat to reorient
            ' the helper's trapezoid.
            workingGeometry.Transform(finalTransMat * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("BodyPrism1") = workingGeometry


            '-------Create Right Horizontal Prism Bodies-------
            Dim condition5 As Boolean = True

            ' Offset -0.75 × DimZZ (-0.1457325 at the default), against -0.05 × DimZZ for the left
            ' prism.
            translation = New Vector(((-DimZZ.Value) * 0.75), 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotmat = GetTransformationMatrix(translation, eulerAngles)
            finalTransMat = postrans * rotmat
            helper.SetActiveMatrix(New Matrix4X4())

            workingGeometry = helper.CreateTrapezoid(MyBase.OccurrenceConnection, DimAA.Value * 0.8, DimBB.Value * 0.8, DimAA.Value * 0.75, DimBB.Value * 0.75, DimZZ.Value * 0.1, True)
            workingGeometry.Transform(finalTransMat * New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True))
            SimplePhysical.Outputs("BodyPrism2") = workingGeometry

            '-------Create Conduit Body-------
            If (DimBB.Value * 0.825) > 0 Then


                ' Conduit placement is x = -DimFF and z = DimBB × 0.825 / 2, which is 0.1306545 at
                ' the default. This is the same translation EvaluateCablePort1 uses. CablePort2
                ' uses the negative Z, so the two ports are 0.261309 apart, equal to this
                ' cylinder's length.
                translation = New Vector(((-DimFF.Value)), 0, (DimBB.Value * 0.825) / 2)
                ' Quarter turn about Y: sa = ca = √2/2 give q1 = q3 = √2/2 and q0 = q2 = 0.
                ' Entries 0–2 therefore become (0, 0, -1) and entries 8–10 become (1, 0, 0),
                ' swapping the roles of X and Z.
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = postrans * rotmat
                helper.SetActiveMatrix(New Matrix4X4())


                ' Radius DimConDia / 2 (0.01905) and length 0.825 × DimBB (0.261309) at the
                ' defaults.
                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, DimConDia.Value / 2, DimBB.Value * 0.825)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("ConduitCylinder1") = workingGeometry
            End If

            '-------Create Face Name Plate-------
            If (DimZZ.Value * 0.45) > 0 Then
                ' Face plate translated -0.15 × DimZZ, extruded 0.45 × DimZZ (0.0874395) from a
                ' 0.8 × DimAA by 0.8 × DimBB rectangle, and stored under the key ff.
                translation = New Vector(((-DimZZ.Value) * 0.15), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = postrans * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                BoxPoints = New Collection(Of Position)()
                BoxPoints.Add(New Position(0, (-DimAA.Value * 0.8 / 2), (-DimBB.Value * 0.8 / 2), False))
                BoxPoints.Add(New Position(0, DimAA.Value * 0.8 / 2, (-DimBB.Value * 0.8 / 2), False))
                BoxPoints.Add(New Position(0, DimAA.Value * 0.8 / 2, (DimBB.Value * 0.8 / 2), False))
                BoxPoints.Add(New Position(0, (-DimAA.Value * 0.8) / 2, (DimBB.Value * 0.8) / 2, False))
                BoxPoints.Add(New Position(0, (-DimAA.Value * 0.8) / 2, (-DimBB.Value * 0.8) / 2, False))

                workingSketch = New Projection3d(New LineString3d(BoxPoints), New Vector(1, 0, 0), DimZZ.Value * 0.45, True)

                workingSketch.Transform(finalTransMat)
                SimplePhysical.Outputs("ff") = workingSketch
            End If

            '-------Switch Geometry-------

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            ' Identity group matrix for the first bolt set. The four sets differ only in this
            ' group matrix: identity; a DimYY shift; a half turn about Y with a -0.05 × DimZZ
            ' shift; and both of those combined.
            rotSwitchBody = GetTransformationMatrix(translation, eulerAngles)

            If DimZZ.Value * 0.05 > 0 Then

                ' Each set has a bolt, a clasp box and a mount cylinder. All three use the local
                ' offset (0, -DimYY / 2, DimXX / 2), which is (0, -0.0635, 0.141351) at the
                ' defaults. The clasp box alone adds -0.025 × DimZZ in X and uses a quarter turn
                ' instead of a half turn.
                translation = New Vector(0, (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                ' Bolt radius DimBoltDia / 2 (0.005588) and length 0.05 × DimZZ (0.0097155) at the
                ' defaults.
                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimZZ.Value * 0.05)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("Bolt1") = workingGeometry

            End If

            ' This guard tests DimXX because the clasp extrusion depth is 0.2 × DimXX; the bolt
            ' and mount blocks around it test DimZZ instead.
            If DimXX.Value * 0.2 > 0 Then
                translation = New Vector((-DimZZ.Value * 0.05 / 2), (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                BoxPoints = New Collection(Of Position)()
                ' Clasp rectangle of ±1.5 × DimBoltDia (±0.016764) by ±0.025 × DimZZ. Its
                ' half-width matches the mount cylinder radius and its full height matches the
                ' bolt length.
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3 / 2), (-DimZZ.Value * 0.05 / 2), False))
                BoxPoints.Add(New Position(0, DimBoltDia.Value * 3 / 2, (-DimZZ.Value * 0.05 / 2), False))
                BoxPoints.Add(New Position(0, DimBoltDia.Value * 3 / 2, DimZZ.Value * 0.05 / 2, False))
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3) / 2, DimZZ.Value * 0.05 / 2, False))
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3) / 2, (-DimZZ.Value * 0.05) / 2, False))

                workingSketch = New Projection3d(New LineString3d(BoxPoints), New Vector(1, 0, 0), DimXX.Value * 0.2, True)

                workingSketch.Transform(finalTransMat)
                SimplePhysical.Outputs("MountBox1") = workingSketch
            End If


            If DimZZ.Value * 0.05 > 0 Then
                translation = New Vector(0, (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                ' Mount cylinder radius is 1.5 × DimBoltDia (0.016764 at the default), with the
                ' same 0.05 × DimZZ length as the bolt.
                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, (DimBoltDia.Value * 3) / 2, DimZZ.Value * 0.05)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("MountCylinder1") = workingGeometry

            End If


            '-------Create Top Vertical Bolts and Clasp-------

            translation = New Vector(0, DimYY.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            ' Second set's group matrix is a pure DimYY translation with no rotation; the blocks
            ' below repeat the first set's local placement under it.
            rotSwitchBody1 = GetTransformationMatrix(translation, eulerAngles)

            'create bolt
            If DimZZ.Value * 0.05 > 0 Then

                translation = New Vector(0, (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody1 * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimZZ.Value * 0.05)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("Bolt2") = workingGeometry

            End If


            If DimXX.Value * 0.2 > 0 Then
                translation = New Vector((-DimZZ.Value * 0.05 / 2), (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody1 * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                BoxPoints = New Collection(Of Position)()
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3 / 2), (-DimZZ.Value * 0.05 / 2), False))
                BoxPoints.Add(New Position(0, DimBoltDia.Value * 3 / 2, (-DimZZ.Value * 0.05 / 2), False))
                BoxPoints.Add(New Position(0, DimBoltDia.Value * 3 / 2, DimZZ.Value * 0.05 / 2, False))
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3) / 2, DimZZ.Value * 0.05 / 2, False))
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3) / 2, (-DimZZ.Value * 0.05) / 2, False))

                workingSketch = New Projection3d(New LineString3d(BoxPoints), New Vector(1, 0, 0), DimXX.Value * 0.2, True)

                workingSketch.Transform(finalTransMat)
                SimplePhysical.Outputs("MountBox2") = workingSketch
            End If


            If (DimZZ.Value * 0.05) > 0 Then
                translation = New Vector(0, (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody1 * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, (DimBoltDia.Value * 3) / 2, DimZZ.Value * 0.05)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("MountCylinder2") = workingGeometry
            End If

            '-------Create 3rd Vertical Bolt and Clasp-------

            translation = New Vector(((-DimZZ.Value) * 0.05), 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            ' Third set's group matrix is a half turn about Y plus -0.05 × DimZZ in X. Otherwise
            ' its blocks match the first set.
            rotSwitchBody2 = GetTransformationMatrix(translation, eulerAngles)

            'create bolt
            If (DimZZ.Value * 0.05) > 0 Then
                translation = New Vector(0, (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody2 * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimZZ.Value * 0.05)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("Bolt3") = workingGeometry
            End If

            If (DimXX.Value * 0.2) > 0 Then
                translation = New Vector((-DimZZ.Value * 0.05 / 2), (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody2 * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                BoxPoints = New Collection(Of Position)()
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3 / 2), (-DimZZ.Value * 0.05 / 2), False))
                BoxPoints.Add(New Position(0, DimBoltDia.Value * 3 / 2, (-DimZZ.Value * 0.05 / 2), False))
                BoxPoints.Add(New Position(0, DimBoltDia.Value * 3 / 2, DimZZ.Value * 0.05 / 2, False))
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3) / 2, DimZZ.Value * 0.05 / 2, False))
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3) / 2, (-DimZZ.Value * 0.05) / 2, False))

                workingSketch = New Projection3d(New LineString3d(BoxPoints), New Vector(1, 0, 0), DimXX.Value * 0.2, True)

                workingSketch.Transform(finalTransMat)
                SimplePhysical.Outputs("MountBox3") = workingSketch
            End If


            If (DimZZ.Value * 0.05) > 0 Then
                translation = New Vector(0, (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody2 * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, (DimBoltDia.Value * 3) / 2, DimZZ.Value * 0.05)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("MountCylinder3") = workingGeometry
            End If

            '-------Create 4th Vertical Bolt and Clasp-------

            translation = New Vector(((-DimZZ.Value) * 0.05), DimYY.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            ' Fourth set combines the DimYY shift of the second set with the half turn and X shift
            ' of the third.
            rotSwitchBody3 = GetTransformationMatrix(translation, eulerAngles)

            If (DimZZ.Value * 0.05) > 0 Then
                translation = New Vector(0, (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody3 * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, DimBoltDia.Value / 2, DimZZ.Value * 0.05)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("Bolt4") = workingGeometry
            End If

            If (DimXX.Value * 0.2) > 0 Then
                translation = New Vector((-DimZZ.Value * 0.05 / 2), (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI / 2, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody3 * rotmat
                helper.SetActiveMatrix(New Matrix4X4())


                BoxPoints = New Collection(Of Position)()
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3 / 2), (-DimZZ.Value * 0.05 / 2), False))
                BoxPoints.Add(New Position(0, DimBoltDia.Value * 3 / 2, (-DimZZ.Value * 0.05 / 2), False))
                BoxPoints.Add(New Position(0, DimBoltDia.Value * 3 / 2, DimZZ.Value * 0.05 / 2, False))
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3) / 2, DimZZ.Value * 0.05 / 2, False))
                BoxPoints.Add(New Position(0, (-DimBoltDia.Value * 3) / 2, (-DimZZ.Value * 0.05) / 2, False))

                workingSketch = New Projection3d(New LineString3d(BoxPoints), New Vector(1, 0, 0), DimXX.Value * 0.2, True)

                workingSketch.Transform(finalTransMat)
                SimplePhysical.Outputs("MountBox4") = workingSketch
            End If


            If (DimZZ.Value * 0.05) > 0 Then
                translation = New Vector(0, (-DimYY.Value) / 2, DimXX.Value / 2)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchBody3 * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, (DimBoltDia.Value * 3) / 2, DimZZ.Value * 0.05)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("MountCylinder4") = workingGeometry
            End If

            '-------Create Switch Name Plate-------

            translation = New Vector(0, DimYY.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            ' Name plate group matrix is a DimYY / 3 shift with no rotation; the switch box and
            ' switch cylinder are composed with it instead of postrans.
            rotSwitchNamePlate = GetTransformationMatrix(translation, eulerAngles)

            If (DimAA.Value * 0.4) > 0 Then
                ' Switch box at x = 0.05 × DimZZ - DimZZ (-0.1845945) and y = DimYY / 4 (0.03175)
                ' at the defaults.
                translation = New Vector((DimZZ.Value * 0.1 / 2) - DimZZ.Value, (DimYY.Value / 4), 0)
                ' Angles (0, 0, -π/2) give sb = -√2/2 and cb = √2/2, so q2 = -√2/2 and q3 = √2/2.
                ' Entries 0–2 become (0, -1, 0) and 4–6 become (1, 0, 0), a quarter turn about Z.
                eulerAngles = New Vector(0, 0, Math.PI / -2)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchNamePlate * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                BoxPoints = New Collection(Of Position)()
                ' Rectangle of ±0.05 × DimZZ by ±DimConDia / 2, extruded 0.4 × DimAA (0.1063752 at
                ' the default); the guard tests DimAA because it sets that depth.
                BoxPoints.Add(New Position(0, (-DimZZ.Value * 0.1 / 2), (-DimConDia.Value / 2), False))
                BoxPoints.Add(New Position(0, DimZZ.Value * 0.1 / 2, (-DimConDia.Value / 2), False))
                BoxPoints.Add(New Position(0, DimZZ.Value * 0.1 / 2, (DimConDia.Value / 2), False))
                BoxPoints.Add(New Position(0, (-DimZZ.Value * 0.1) / 2, (DimConDia.Value / 2), False))
                BoxPoints.Add(New Position(0, (-DimZZ.Value * 0.1) / 2, (-DimConDia.Value / 2), False))

                workingSketch = New Projection3d(New LineString3d(BoxPoints), New Vector(1, 0, 0), DimAA.Value * 0.4, True)

                workingSketch.Transform(finalTransMat)
                SimplePhysical.Outputs("SwitchBox1") = workingSketch
            End If

            If (DimZZ.Value * 0.15) > 0 Then
                ' Switch cylinder at x = -0.85 × DimZZ (-0.1651635), radius DimConDia / 2, length
                ' 0.15 × DimZZ.
                translation = New Vector(((-DimZZ.Value) * 0.85), 0, 0)
                eulerAngles = New Vector(0, Math.PI, 0)
                rotmat = GetTransformationMatrix(translation, eulerAngles)
                finalTransMat = rotSwitchNamePlate * rotmat
                helper.SetActiveMatrix(New Matrix4X4())

                workingGeometry = helper.CreateCylinder(MyBase.OccurrenceConnection, DimConDia.Value / 2, DimZZ.Value * 0.15)
                workingGeometry.Transform(finalTransMat)
                SimplePhysical.Outputs("SwitchCylinder1") = workingGeometry
            End If

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            postrans = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody1 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody2 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), DimYY.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody3 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchNamePlate = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            postrans = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody1 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody2 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), DimYY.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody3 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchNamePlate = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            postrans = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody1 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody2 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), DimYY.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody3 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchNamePlate = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            postrans = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody1 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody2 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), DimYY.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody3 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchNamePlate = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            postrans = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, 0, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchBody1 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), 0, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody2 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector((-DimZZ.Value * 0.05), DimYY.Value, 0)
            eulerAngles = New Vector(0, Math.PI, 0)
            rotSwitchBody3 = GetTransformationMatrix(translation, eulerAngles)

            translation = New Vector(0, DimYY.Value / 3, 0)
            eulerAngles = New Vector(0, 0, 0)
            rotSwitchNamePlate = GetTransformationMatrix(translation, eulerAngles)

            '***************************************************************************************************************
            '   End of added code
            '***************************************************************************************************************

        Catch ex As Exception
            ' Rethrows the original exception unchanged, so construction failures reach the caller
            ' with their stack trace intact.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Applies the same create-or-update pattern to each of the three assembly outputs in turn,
    ''' then calls EvaluateWeightCG for the occurrence.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try
            ' Must come first, because CreateCablePort1/2 and EvaluateCablePort1/2 read _equipment
            ' for the part number and placement matrix.
            _equipment = CType(Occurrence, Equipment)

            '---------------------------------------------------
            'Create Datum Point that is over the Physical Aspect
            '---------------------------------------------------
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' Creates the output on first evaluation. Later evaluations re-place it only while
                ' the user has not taken control of its behaviour, so user edits are kept.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                Else
                    If Not IsBehaviorControlledByUser(DatumPoint1.Output) Then EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' An output under user control may be deleted on its own; otherwise it stays tied
                ' to the assembly.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Same pattern as the datum point; an output the user has deleted is skipped and not
            ' recreated.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                Else
                    If Not IsBehaviorControlledByUser(CablePort1.Output) Then EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                Else
                    If Not IsBehaviorControlledByUser(CablePort2.Output) Then EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    'Construct the primary box cable port geometry using the supplied dimensions
    '----------------------------------------------------------------------------------------------------
    Private Function CreateCablePort1() As BusinessObject
        ' Port index 1 under the equipment's part number. EvaluateCablePort1 is called before
        ' returning, so a new port is already located and oriented.
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        newPort.PortConstraint.ReferenceGeometry = CablePort1.Output

        'Assign Business Object
        Dim businessObject As BusinessObject = newPort

        'Evaluate Port
        EvaluateCablePort1(businessObject)

        Return businessObject
    End Function
    ''' <summary>
    ''' Re-places the port from the current inputs on every evaluation, so changes to DimFF or DimBB
    ''' move it together with the conduit cylinder.
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = PortPlacementType.MountingFace

        'Establish equipment transform matrix
        'Initial transform of the apparatus point
        Dim translation As New Vector(-DimFF.Value, 0, (DimBB.Value * 0.825) / 2)
        Dim eulerAngles As New Vector(0, Math.PI / 2, 0)

        'get translation vector from equipment box to plot
        Dim postrans As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        port.Location = postrans.Origin
        port.NormalVector = postrans.XAxis

    End Sub

    'Construct the primary box cable port geometry using the supplied dimensions
    '----------------------------------------------------------------------------------------------------
    Private Function CreateCablePort2() As BusinessObject
        ' Same as CreateCablePort1 but with port index 2 and the CablePort2 output.
        Dim newPort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        newPort.PortConstraint.ReferenceGeometry = CablePort2.Output

        'Assign Business Object
        Dim businessObject As BusinessObject = newPort

        'Evaluate Port
        EvaluateCablePort2(businessObject)

        Return businessObject
    End Function
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = PortPlacementType.MountingFace

        'Establish equipment transform matrix
        'Initial transform of the apparatus point
        Dim translation As New Vector(-DimFF.Value, 0, (-DimBB.Value * 0.825) / 2)
        Dim eulerAngles As New Vector(0, Math.PI / 2, 0)

        'get translation vector from equipment box to plot
        Dim postrans As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        port.Location = postrans.Origin
        port.NormalVector = postrans.XAxis

    End Sub

    ''' <summary>
    ''' Creates the datum shape at the local origin and evaluates it right away, so a new datum is
    ''' already positioned when returned.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        'Construct geometry
        Dim location As New Position(0, 0, 0)

        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", CType(256, AspectID), AxisDirection.Origin, location, False)

        'Assign Datum to Output
        Dim businessObject As BusinessObject = shape

        'Evaluate Datum
        EvaluateDatumPoint1(businessObject)

        Return businessObject
    End Function
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
        Dim shape As GenericShape = CType(businessObject, GenericShape)

        'Locate Datum at model origin
        Dim location As New Position(0, 0, 0)
        ' Repositions the datum relative to its parent on each evaluation, keeping it at the
        ' equipment's local origin whatever the dimension inputs are.
        SetChildPositonRelativeToParent(shape, location)

    End Sub

    ''' <summary>
    ''' Returns Math.Atan of the argument, an angle in radians between -π/2 and π/2.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Implements ICustomWeightCG; its body is empty, so no weight or center of gravity is computed
    ''' in this class.
    ''' </summary>
    Public Sub EvaluateWeightCG(businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG
    End Sub

    ''' <summary>
    ''' Flat copy of a PipePortDef's values, with enumerated values held as Long and the nominal
    ''' diameter split into size and units.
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
        Public Sub New(pipePortDef As PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset

            ' For termination class 5, the flange projection and seating depth take the
            ' definition's combined offset and depth values. For any other class both stay 0,
            ' while the combined fields are still copied unchanged.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If

            ' FlowDirection and PressureRating are converted to Long explicitly before storing.
            Me.FlowDirection = CType(pipePortDef.FlowDirection, Long)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD keeps only the numeric size; its unit string goes to NPDUnitType on the next
            ' line.
            Me.NPD = pipePortDef.NPD.Size
            Me.NPDUnitType = pipePortDef.NPD.Units
            Me.PipingInsideDiameter = pipePortDef.PipingInsideDiameter
            Me.PipingOutsideDiameter = pipePortDef.PipingOutsideDiameter
            Me.PipingPointBasis = pipePortDef.PipingPointBasis
            PortIndex = pipePortDef.PortIndex
            Me.PressureRating = CType(pipePortDef.PressureRating, Long)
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
End Class
