' Builds the solid model of a drive unit from primitives and places one datum point and three
' cable ports on it. ConstructOutputs builds the physical aspect: each part gets a translation and
' Euler angles from the inputs, GetTransformationMatrix turns them into a 4x4 matrix, that matrix
' is combined with the shared localMatrix, and the transformed shape is stored under its own name
' in SimplePhysical. EvaluateAssembly separately creates or re-places the datum point and ports.
' It caches the occurrence in _equipment first, because every port routine reads its part number
' and matrix. All sizes come from the InputDouble fields, read through .Value.
Imports System.Math
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
''' <summary>
''' VariableOutputs fits ConstructOutputs, which assigns most physical outputs only when a size
''' derived from the inputs is positive, so the set of named outputs in SimplePhysical can differ
''' between input sets; the trapezoid output is the only one assigned unconditionally.
''' </summary>
<VariableOutputs()> _
<SymbolVersion("1.0.0.0")> _
<CacheOption(CacheOptionType.Cached)> _
Public Class ACE1
    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG

    ''' <summary>
    ''' Occurrence cast to Equipment, assigned at the start of EvaluateAssembly; the Create and
    ''' Evaluate port routines read its Part.PartNumber and Matrix, so they depend on that
    ''' assignment having run first.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Catalog part input at index 1; the dimension inputs that follow take indices 2 through 19,
    ''' each with a name, a description and a default value.
    ''' </summary>
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' DimBWD is the x spacing of the four drive bolts and their pads: bolts sit at plus and minus
    ''' DimBWD/2, so the default puts them at x = ±0.252984.
    ''' </summary>
    <InputDouble(2, "DimBWD", "Drive Bolt Width Distance", 0.505968)> Public DimBWD As InputDouble
    <InputDouble(3, "DimDBD", "Drive Bolt Diameter", 0.017526)> Public DimDBD As InputDouble
    <InputDouble(4, "DimDBD2", "Drive Bolt Diameter2", 0.03175)> Public DimDBD2 As InputDouble
    <InputDouble(5, "DimDBHD", "Drive Bolt Height Distance", 0.249936)> Public DimDBHD As InputDouble
    <InputDouble(6, "DimDBHD2", "Drive Bolt Height Distance2", 0.15621)> Public DimDBHD2 As InputDouble
    ''' <summary>
    ''' DimDH sets the z extent of the body (DimDH/1.15) and of both face plates (full DimDH), and
    ''' -DimDH/2 is the z base from which the bolt rows, operating handle and operating base are
    ''' offset.
    ''' </summary>
    <InputDouble(7, "DimDH", "Drive Height", 0.751332)> Public DimDH As InputDouble
    <InputDouble(8, "DimDH2", "Drive Height2", 0.812292)> Public DimDH2 As InputDouble
    ''' <summary>
    ''' DimDL drives nearly every y position: the body depth DimDL/1.5 + DimDL/32, plate thickness
    ''' DimDL/12, bolt length DimDL/20 and the leftover depth used by the shrouds are all fractions
    ''' of it.
    ''' </summary>
    <InputDouble(9, "DimDL", "Drive Length", 0.399796)> Public DimDL As InputDouble
    <InputDouble(10, "DimDW", "Drive Width", 0.598932)> Public DimDW As InputDouble
    ''' <summary>
    ''' DimGenA1 to DimGenE1 place the cable ports: port 1 at (D1, -B1), port 2 at (D1, -A1) and
    ''' port 3 at (E1, -C1) in x and y; DimGenD1 also sizes the first handle cylinder, the trapezoid
    ''' and the operating handle.
    ''' </summary>
    <InputDouble(11, "DimGenA1", "A1", 0.2159)> Public DimGenA1 As InputDouble
    <InputDouble(12, "DimGenB1", "B1", 0.10668)> Public DimGenB1 As InputDouble
    <InputDouble(13, "DimGenC1", "C1", 0.1016)> Public DimGenC1 As InputDouble
    <InputDouble(14, "DimGenD1", "D1", 0.0127)> Public DimGenD1 As InputDouble
    <InputDouble(15, "DimGenE1", "E1", 0.17145)> Public DimGenE1 As InputDouble
    ''' <summary>
    ''' DimPH2 raises the operating base (times 1.05) and the operating handle above -DimDH/2;
    ''' DimPHD sets the trapezoid depth (times 1.05) and is used directly as the window's z
    ''' position.
    ''' </summary>
    <InputDouble(16, "DimPH2", "Drive Part Height Distance2", 0.249682)> Public DimPH2 As InputDouble
    <InputDouble(17, "DimPHD", "Drive Part Height Distance", 0.080264)> Public DimPHD As InputDouble
    <InputDouble(18, "DimPWD", "Drive Part Width Distance", 0.171196)> Public DimPWD As InputDouble
    <InputDouble(19, "DimPWD2", "Drive Part Width Distance2", 0.125984)> Public DimPWD2 As InputDouble


    ''' <summary>
    ''' The four assembly outputs are indexed 1 to 4 and are created and refreshed by
    ''' EvaluateAssembly, not by ConstructOutputs.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.No)> _
    Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Owner)> _
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Owner)> _
    Public CablePort2 As AssemblyOutput
    <AssemblyOutput(4, "CablePort3")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.Owner)> _
    Public CablePort3 As AssemblyOutput

    ''' <summary>
    ''' Every shape ConstructOutputs builds is stored in this aspect under its own string key, from
    ''' Body through Window.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition


    ''' <summary>
    ''' Builds a rotation-plus-translation matrix from Euler angles in radians by first forming a
    ''' unit quaternion from the half angles and then expanding it into the 3x3 rotation block. The
    ''' function has no declared return type, so every caller casts its result with CType to
    ''' Matrix4X4.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)

        Dim aSinZHalf, aCosZHalf As Double
        Dim aSinXHalf, aCosXHalf As Double
        Dim aSinYHalf, aCosYHalf As Double

        ' Each angle is halved because a quaternion encodes a rotation by theta through the sine
        ' and cosine of theta/2.
        aSinYHalf = Sin(eulerAngles.Y / 2)
        aCosYHalf = Cos(eulerAngles.Y / 2)

        aSinZHalf = Sin(eulerAngles.Z / 2)
        aCosZHalf = Cos(eulerAngles.Z / 2)

        aSinXHalf = Sin(eulerAngles.X / 2)
        aCosXHalf = Cos(eulerAngles.X / 2)

        Dim aCosYCosZ, aSinYSinZ As Double

        ' These two products are shared by q1 and q0 below, so they are computed once.
        aCosYCosZ = aCosYHalf * aCosZHalf
        aSinYSinZ = aSinYHalf * aSinZHalf


        Dim q0, q1, q2, q3 As Double

        ' The four terms form the quaternion, with q0 the scalar part and q1 to q3 the vector
        ' part; with eulerAngles (0, 0, PI/2) they give q0 = q3 = 0.7071 and q1 = q2 = 0, a
        ' quarter turn about z.
        q1 = aSinXHalf * aCosYCosZ - aCosXHalf * aSinYSinZ
        q2 = aCosXHalf * aSinYHalf * aCosZHalf + aSinXHalf * aCosYHalf * aSinZHalf
        q3 = aCosXHalf * aCosYHalf * aSinZHalf - aSinXHalf * aSinYHalf * aCosZHalf
        q0 = aCosXHalf * aCosYCosZ + aSinXHalf * aSinYSinZ

        Dim NewTransMatrix As New Matrix4X4

        ' Indices 0-2 receive the image of the x axis, 4-6 the y axis and 8-10 the z axis, with 3,
        ' 7 and 11 zero. For the quarter turn above, index 0 = q0² - q3² = 0 and index 1 = 2·q0·q3
        ' = 1, so x maps to (0, 1, 0), and index 4 = -1 maps y to (-1, 0, 0).
        NewTransMatrix.SetIndexValue(0, (q0 * q0) + (q1 * q1) - (q2 * q2) - (q3 * q3))
        NewTransMatrix.SetIndexValue(1, (2 * q1 * q2) + (2 * q0 * q3))
        NewTransMatrix.SetIndexValue(2, (2 * q1 * q3) - (2 * q0 * q2))
        NewTransMatrix.SetIndexValue(3, 0.0)

        NewTransMatrix.SetIndexValue(4, (2 * q1 * q2) - (2 * q0 * q3))
        NewTransMatrix.SetIndexValue(5, (q0 * q0) - (q1 * q1) + (q2 * q2) - (q3 * q3))
        NewTransMatrix.SetIndexValue(6, (2 * q2 * q3) + (2 * q0 * q1))
        NewTransMatrix.SetIndexValue(7, 0.0)

        NewTransMatrix.SetIndexValue(8, (2 * q1 * q3) + (2 * q0 * q2))
        NewTransMatrix.SetIndexValue(9, (2 * q2 * q3) - (2 * q0 * q1))
        NewTransMatrix.SetIndexValue(10, (q0 * q0) - (q1 * q1) - (q2 * q2) + (q3 * q3))
        NewTransMatrix.SetIndexValue(11, 0.0)


        ' Indices 12-14 hold the translation and 15 is 1, so the matrix origin equals the
        ' translation vector; the port routines read it back as Origin.
        NewTransMatrix.SetIndexValue(12, translation.X)
        NewTransMatrix.SetIndexValue(13, translation.Y)
        NewTransMatrix.SetIndexValue(14, translation.Z)
        NewTransMatrix.SetIndexValue(15, 1.0)


        Return NewTransMatrix


    End Function

    ''' <summary>
    ''' Builds every solid of the physical aspect. Each block computes a translation and Euler
    ''' angles from the inputs, builds the part matrix, combines it with localMatrix, creates the
    ''' primitive, transforms it and stores it under its output name. Most blocks run only when the
    ''' size they use is positive, so a zero or negative input leaves that output unassigned.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()

        Dim helper As SymbolGeometryHelper
        Dim translation, eulerAngles As Vector

        Try

            ' One helper serves all the cylinder and trapezoid parts; its active matrix is reset
            ' before each use.
            helper = New SymbolGeometryHelper

            ' get local transformation matrix
            Dim transformationMatrix, localMatrix As New Matrix4X4
            ' localMatrix is a rotation by PI about x and by PI about y. Half angles of PI/2 give
            ' q = (0, 0, 0, -1), so up to rounding indices 0 and 5 are -1 and index 10 is 1: it
            ' negates x and y and keeps z, a half turn about z. Every part below is combined with
            ' it, so all parts receive the same flip.
            translation = New Vector(0.0, 0.0, 0.0)
            eulerAngles = New Vector(PI, PI, 0.0)
            localMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            'Free move cartoon 
            If (DimDW.Value / 1.25) > 0.0 Then


                ' The body is a box DimDW/1.25 wide in x, DimDL/1.5 + DimDL/32 deep in y and
                ' DimDH/1.15 tall in z. The x offset of minus half the width centres the sweep on
                ' x = 0, and the y offset of half the depth plus DimDL/32 puts its near face at y
                ' = DimDL/32. With defaults the depth is 0.279025, so the body spans y from
                ' 0.012494 to 0.291519.
                translation = New Vector(-(DimDW.Value / 1.25) / 2, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2 + DimDL.Value / 32, 0.0)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ' The five points trace a closed rectangle in the x = 0 plane, with the fifth
                ' repeating the first, centred on the origin in y and z.
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 1.5 + DimDL.Value / 32) / 2, -(DimDH.Value / 1.15) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2, -(DimDH.Value / 1.15) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 1.5 + DimDL.Value / 32) / 2, (DimDH.Value / 1.15) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 1.5 + DimDL.Value / 32) / 2, (DimDH.Value / 1.15) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 1.5 + DimDL.Value / 32) / 2, -(DimDH.Value / 1.15) / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                ' Sweeping the rectangle along +x by the body width makes a box whose x range
                ' starts at the profile plane, which is why the translation above shifts x back by
                ' half the width.
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimDW.Value / 1.25, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("Body") = projection1

            End If


            'Front face
            If DimDW.Value > 0.0 Then


                ' The front plate is DimDL/12 thick in y, and its centre is placed so that its
                ' near face meets the body's far face: centre y = DimDL/32 + DimDL/1.5 + DimDL/32
                ' + DimDL/12 - DimDL/24. Defaults give centre 0.308177 and a span of 0.291519 to
                ' 0.324835. It is full width DimDW and full height DimDH, larger than the body in
                ' both directions.
                translation = New Vector(-DimDW.Value / 2, -(DimDL.Value / 12) / 2 + DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 32 + DimDL.Value / 12, 0.0)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 12) / 2, DimDH.Value / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 12) / 2, DimDH.Value / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimDW.Value, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("Body2") = projection1

            End If

            'Back face
            If DimDW.Value > 0.0 Then


                ' This is the same plate shifted one more plate thickness in y, so with defaults
                ' it spans 0.324835 to 0.358151 and touches the front plate. Its far face,
                ' DimDL/32 + DimDL/1.5 + DimDL/32 + 2·DimDL/12, is the y value from which the
                ' operating base, shroud base and window are positioned.
                translation = New Vector(-DimDW.Value / 2, -(DimDL.Value / 12) / 2 + DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 32 + DimDL.Value / 12 * 2, 0.0)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 12) / 2, DimDH.Value / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 12) / 2, DimDH.Value / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 12) / 2, -DimDH.Value / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimDW.Value, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("Body3") = projection1

            End If

            'op handle1
            If (DimGenD1.Value / 1.3) > 0.0 Then


                ' Cylinder of radius DimDBD2/2 and length DimGenD1/1.3, turned a quarter turn
                ' about z and raised to z = DimDH2/2.05; its y is the body's far face, pulled back
                ' by its length and pushed forward by DimGenD1/7.
                translation = New Vector(0.0, -DimGenD1.Value / 1.3 + DimDL.Value / 32 + DimDL.Value / 1.5 + DimDL.Value / 32 + DimGenD1.Value / 7, DimDH2.Value / 2.05)
                eulerAngles = New Vector(0.0, 0.0, PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                ' CreateCylinder builds the solid in the helper's base frame, and the Transform on
                ' the next line is what places it, since the active matrix was just reset.
                projection1 = helper.CreateCylinder(OccurrenceConnection, DimDBD2.Value / 2, DimGenD1.Value / 1.3)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Bolt") = projection1

            End If

            'Drive bolt 1
            If (DimDL.Value / 20) > 0.0 Then


                ' The four drive bolts form a rectangle: x is +DimBWD/2 for bolts 1 and 2 and
                ' -DimBWD/2 for bolts 3 and 4, and z is -DimDH/2 + DimDBHD2 for bolts 1 and 4 and
                ' that plus DimDBHD for bolts 2 and 3. With defaults the corners are at x =
                ' ±0.252984 and z = -0.219456 or 0.03048.
                translation = New Vector(DimBWD.Value / 2, -(DimDL.Value / 20) / 5, -DimDH.Value / 2 + DimDBHD2.Value)
                eulerAngles = New Vector(0.0, 0.0, PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                ' Each bolt is a cylinder of diameter DimDBD and length DimDL/20; the y offset of
                ' minus a fifth of that length is shared by all four, so they stand at the same
                ' depth.
                projection1 = helper.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDL.Value / 20)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Bolt1") = projection1

            End If

            'Drive bolt 2
            If (DimDL.Value / 20) > 0.0 Then


                translation = New Vector(DimBWD.Value / 2, -(DimDL.Value / 20) / 5, -DimDH.Value / 2 + DimDBHD2.Value + DimDBHD.Value)
                eulerAngles = New Vector(0.0, 0.0, PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDL.Value / 20)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Bolt2") = projection1

            End If

            'Drive bolt 3
            If (DimDL.Value / 20) > 0.0 Then


                ' Bolts 3 and 4 repeat bolts 2 and 1 with x negated.
                translation = New Vector(-DimBWD.Value / 2, -(DimDL.Value / 20) / 5, -DimDH.Value / 2 + DimDBHD2.Value + DimDBHD.Value)
                eulerAngles = New Vector(0.0, 0.0, PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDL.Value / 20)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Bolt3") = projection1

            End If

            'Drive bolt 4
            If (DimDL.Value / 20) > 0.0 Then


                translation = New Vector(-DimBWD.Value / 2, -(DimDL.Value / 20) / 5, -DimDH.Value / 2 + DimDBHD2.Value)
                eulerAngles = New Vector(0.0, 0.0, PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, DimDBD.Value / 2, DimDL.Value / 20)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Bolt4") = projection1

            End If

            'Bolt plcement
            If (DimDBHD2.Value / 1.5) > 0.0 Then


                ' Rectangular pad behind bolt 2, the +x bolt in the higher z row. The profile is
                ' DimDL/32 by DimDBHD2/2.5 in y and z, swept DimDBHD2/1.5 along x. The y offset of
                ' DimDL/64 puts the pad's near face at y = 0. With defaults the length is 0.10414
                ' and the pad runs from x = 0.166201 to 0.270341, covering the bolt at 0.252984.
                translation = New Vector(DimBWD.Value / 2 - (DimDBHD2.Value / 1.5) / 1.2, DimDL.Value / 32 / 2, -DimDH.Value / 2 + DimDBHD2.Value + DimDBHD.Value)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 32) / 2, (DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, (DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimDBHD2.Value / 1.5, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("BoltPlacement") = projection1

            End If


            'Bolt plcement2
            If (DimDBHD2.Value / 1.5) > 0.0 Then


                ' Same pad for bolt 1, in the lower z row.
                translation = New Vector(DimBWD.Value / 2 - (DimDBHD2.Value / 1.5) / 1.2, DimDL.Value / 32 / 2, -DimDH.Value / 2 + DimDBHD2.Value)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 32) / 2, (DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, (DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimDBHD2.Value / 1.5, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("BoltPlacement2") = projection1

            End If

            'Bolt plcement3
            If (DimDBHD2.Value / 1.5) > 0.0 Then


                ' Pads 3 and 4 mirror pads 1 and 2 across x = 0. A pad starting at -length - BWD/2
                ' + length/1.2 and sweeping +length ends at -(BWD/2 - length/1.2), the negative of
                ' pad 1's start. Defaults give -0.270341 to -0.166201.
                translation = New Vector(-(DimDBHD2.Value / 1.5) - DimBWD.Value / 2 + (DimDBHD2.Value / 1.5) / 1.2, DimDL.Value / 32 / 2, -DimDH.Value / 2 + DimDBHD2.Value + DimDBHD.Value)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 32) / 2, (DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, (DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimDBHD2.Value / 1.5, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("BoltPlacement3") = projection1

            End If

            'Bolt plcement4
            If (DimDBHD2.Value / 1.5) > 0.0 Then


                translation = New Vector(-(DimDBHD2.Value / 1.5) - DimBWD.Value / 2 + (DimDBHD2.Value / 1.5) / 1.2, DimDL.Value / 32 / 2, -DimDH.Value / 2 + DimDBHD2.Value)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, (DimDL.Value / 32) / 2, (DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, (DimDBHD2.Value / 2.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -(DimDL.Value / 32) / 2, -(DimDBHD2.Value / 2.5) / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimDBHD2.Value / 1.5, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("BoltPlacement4") = projection1

            End If
            'Trapezoid
            Dim capped As Boolean = True

            ' The trapezoid's y is the body's far face pulled back by DimGenD1/4. Its z is
            ' -DimDH/2 + DimDH2, lowered by its own depth DimPHD·1.05. The Euler angles turn it by
            ' -PI/2 about y and PI/2 about z before the fixed axis permutation below is applied.
            translation = New Vector(0.0, -(DimGenD1.Value / 2) / 2 + DimDL.Value / 32 + DimDL.Value / 1.5 + DimDL.Value / 32, -DimPHD.Value * 1.05 - DimDH.Value / 2 + DimDH2.Value)
            eulerAngles = New Vector(0.0, -PI / 2, PI / 2)
            transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
            transformationMatrix = localMatrix * transformationMatrix
            helper.SetActiveMatrix(New Matrix4X4())


            Dim trapezoid As Geometry3d
            ' Unlike every other part, this block has no size guard, so BoltPlacement5 is produced
            ' for every input set; the two width values are DimDW/3 and DimDW/6, the depth is
            ' DimPHD·1.05, and capped is passed as True.
            trapezoid = helper.CreateTrapezoid(OccurrenceConnection, DimDW.Value / 3, DimGenD1.Value / 2, DimDW.Value / 6, DimGenD1.Value / 2, DimPHD.Value * 1.05, capped)

            ' Fixed 0/1 axis permutation with zero translation, used only for the trapezoid and
            ' multiplied into its placement on the next line.
            Dim transformationMatrix1 As New Matrix4X4(New Double() {0, 1, 0, 0, 0, 0, 1, 0, 1, 0, 0, 0, 0, 0, 0, 1}, True)

            ' The permutation is the right-hand factor here, the same position each part matrix
            ' takes in localMatrix * part; swapping the factors would generally change the result,
            ' since matrix products do not commute.
            trapezoid.Transform(transformationMatrix * transformationMatrix1)

            SimplePhysical.Outputs("BoltPlacement5") = trapezoid
            'Cylinder1
            If (DimDL.Value / 32) > 0.0 Then


                ' Disc of fixed radius 0.0508 and thickness DimDL/32 at the origin, the same
                ' thickness as the space between y = 0 and the body's near face.
                translation = New Vector(0.0, 0.0, 0.0)
                eulerAngles = New Vector(0.0, 0.0, PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, 0.0508, DimDL.Value / 32)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Cylinder1") = projection1

            End If


            'Hinge
            If (DimDBHD2.Value / 2) > 0.0 Then


                ' Hinge pin of fixed radius 0.0127 and length DimDBHD2/2, turned 3PI/2 about y and
                ' set one radius beyond the plates' +x edge at DimDW/2 + 0.0127. Its y is
                ' DimDL/1.5 + DimDL/32 + DimDL/12 + 0.0127, which is 0.325041 with defaults, close
                ' to the joint between the two plates at 0.324835.
                translation = New Vector(DimDW.Value / 2 + 0.0127, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 12 + 0.0127, -(DimDBHD2.Value / 2) / 2 + DimDH.Value / 2 - DimDBHD2.Value / 2)
                eulerAngles = New Vector(0.0, 3 * PI / 2, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, 0.0127, DimDBHD2.Value / 2)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Hinge") = projection1

            End If


            'Hinge2
            If (DimDBHD2.Value / 2) > 0.0 Then


                ' The second pin differs only in the sign of the DimDH/2 and DimDBHD2/2 terms, so
                ' the two pins sit symmetrically about z = -DimDBHD2/4; defaults give z = 0.258508
                ' for Hinge and -0.336614 here.
                translation = New Vector(DimDW.Value / 2 + 0.0127, DimDL.Value / 1.5 + DimDL.Value / 32 + DimDL.Value / 12 + 0.0127, -(DimDBHD2.Value / 2) / 2 - DimDH.Value / 2 + DimDBHD2.Value / 2)
                eulerAngles = New Vector(0.0, 3 * PI / 2, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, 0.0127, DimDBHD2.Value / 2)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Hinge2") = projection1

            End If


            'Operating base
            If (DimPWD.Value / 4) > 0.0 Then


                ' The inner expression DimDL - (DimDL/1.5 + DimDL/32) - 2·DimDL/12 - DimDL/32 is
                ' the depth left after the body and both plates: DimDL·0.104167, or 0.041646 with
                ' defaults. DimDL minus it is the back plate's far face, 0.358151. Adding
                ' 0.003175, half this plate's thickness, puts the base's near face exactly on that
                ' face. Its x start is DimPWD - DimPWD/10.
                translation = New Vector(DimPWD.Value - (DimPWD.Value / 4) / (2.5), 0.0031750000000000003 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32), -DimDH.Value / 2 + DimPH2.Value * 1.05)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ' The profile is 0.00635 thick in y and DimPWD2/2 tall in z, and it is swept
                ' DimPWD/4 along x.
                ctrlPoints.Add(New Position(0.0, -0.0031750000000000003, -(DimPWD2.Value / 2) / 2, False))
                ctrlPoints.Add(New Position(0.0, 0.0031750000000000003, -(DimPWD2.Value / 2) / 2, False))
                ctrlPoints.Add(New Position(0.0, 0.0031750000000000003, (DimPWD2.Value / 2) / 2, False))
                ctrlPoints.Add(New Position(0.0, -0.0031750000000000003, (DimPWD2.Value / 2) / 2, False))
                ctrlPoints.Add(New Position(0.0, -0.0031750000000000003, -(DimPWD2.Value / 2) / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimPWD.Value / 4, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("OperatingBase") = projection1

            End If


            'Operating handle
            If (DimGenD1.Value * 8) > 0.0 Then


                ' Written out in full, but the leftover-depth terms cancel: y = DimDL - 0.01905 +
                ' 0.003175 - DimGenD1, which is 0.371221 with defaults. The z matches the
                ' operating base's offset without the 1.05 factor. The y Euler angle is a fixed
                ' value rather than a multiple of PI/2.
                translation = New Vector(DimPWD.Value, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905 + 0.0031750000000000003 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) - DimGenD1.Value, -DimDH.Value / 2 + DimPH2.Value)
                eulerAngles = New Vector(0.0, 3.839724354387525, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                ' The handle radius is DimGenD1/2 and its length is eight times DimGenD1, 0.1016
                ' with defaults; the guard DimGenD1·8 > 0 holds exactly when DimGenD1 > 0.
                projection1 = helper.CreateCylinder(OccurrenceConnection, DimGenD1.Value / 2, DimGenD1.Value * 8)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("OperatingHandle") = projection1

            End If


            'Shroud
            If (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.006350000000000001) > 0.0 Then


                ' Shrouds 1 to 3 run only if the leftover depth exceeds the base plate's 0.00635
                ' thickness, and their length is exactly that excess, 0.035296 with defaults. They
                ' stand at y = DimDL, the back end of the unit, in a row at x = DimPWD, DimPWD/1.3
                ' and DimPWD/1.9. All three are at z = DimDH/2 - 1.1·DimDBHD2, which is 0.203835
                ' with defaults.
                translation = New Vector(DimPWD.Value, DimDL.Value, DimDH.Value / 2 - DimDBHD2.Value * 1.1)
                eulerAngles = New Vector(0.0, 0.0, 3 * PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                ' All six shrouds use the same fixed radius of 0.015875.
                projection1 = helper.CreateCylinder(OccurrenceConnection, 0.015875, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.006350000000000001)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Shroud") = projection1

            End If


            'Shroud2
            If (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.006350000000000001) > 0.0 Then


                translation = New Vector(DimPWD.Value / 1.3, DimDL.Value, DimDH.Value / 2 - DimDBHD2.Value * 1.1)
                eulerAngles = New Vector(0.0, 0.0, 3 * PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, 0.015875, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.006350000000000001)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Shroud2") = projection1

            End If


            'Shroud3
            If (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.006350000000000001) > 0.0 Then


                translation = New Vector(DimPWD.Value / 1.9, DimDL.Value, DimDH.Value / 2 - DimDBHD2.Value * 1.1)
                eulerAngles = New Vector(0.0, 0.0, 3 * PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, 0.015875, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.006350000000000001)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Shroud3") = projection1

            End If


            'Shroud4
            If (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905) > 0.0 Then


                ' Shrouds 4 to 6 need the leftover depth to exceed 0.01905, and they are that much
                ' shorter: 0.022596 with defaults. Once the leftover-depth terms cancel, their y
                ' reduces to DimDL - 0.0127, or 0.387096. They form a second row at the same three
                ' x positions, DimDBHD2·0.25 lower in z than the first row, at 0.164782.
                translation = New Vector(DimPWD.Value / 1.9, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905 + 0.0031750000000000003 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) + 0.0031750000000000003, DimDH.Value / 2 - DimDBHD2.Value * 1.35)
                eulerAngles = New Vector(0.0, 0.0, 3 * PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, 0.015875, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Shroud4") = projection1

            End If


            'Shroud5
            If (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905) > 0.0 Then


                translation = New Vector(DimPWD.Value / 1.3, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905 + 0.0031750000000000003 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) + 0.0031750000000000003, DimDH.Value / 2 - DimDBHD2.Value * 1.35)
                eulerAngles = New Vector(0.0, 0.0, 3 * PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, 0.015875, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Shroud5") = projection1

            End If


            'Shroud6
            If (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905) > 0.0 Then


                translation = New Vector(DimPWD.Value, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905 + 0.0031750000000000003 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) + 0.0031750000000000003, DimDH.Value / 2 - DimDBHD2.Value * 1.35)
                eulerAngles = New Vector(0.0, 0.0, 3 * PI / 2)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix
                helper.SetActiveMatrix(New Matrix4X4())


                Dim projection1 As Geometry3d
                projection1 = helper.CreateCylinder(OccurrenceConnection, 0.015875, DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32 - 0.01905)
                projection1.Transform(transformationMatrix)
                'output 
                SimplePhysical.Outputs("Shroud6") = projection1

            End If


            'Shroud base
            If (DimPWD.Value / 1.3) > 0.0 Then


                ' The shroud base plate has the same y as the operating base, so its near face
                ' also sits on the back plate's far face. Its z is DimDH/2 - 1.22·DimDBHD2 and its
                ' x starts at DimPWD2 - DimPWD/2.8. The profile is 0.00635 thick and DimPWD2/1.5
                ' tall, swept DimPWD/1.3 along x.
                translation = New Vector(-(DimPWD.Value / 1.4) / 2 + DimPWD2.Value, 0.0031750000000000003 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32), DimDH.Value / 2 - DimDBHD2.Value * 1.22)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ctrlPoints.Add(New Position(0.0, -0.0031750000000000003, -(DimPWD2.Value / 1.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, 0.0031750000000000003, -(DimPWD2.Value / 1.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, 0.0031750000000000003, (DimPWD2.Value / 1.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -0.0031750000000000003, (DimPWD2.Value / 1.5) / 2, False))
                ctrlPoints.Add(New Position(0.0, -0.0031750000000000003, -(DimPWD2.Value / 1.5) / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimPWD.Value / 1.3, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("ShroudBase") = projection1

            End If


            'Window
            If (DimPWD2.Value / 2) > 0.0 Then


                ' The two 0.003175 terms cancel, so the window's centre plane is the back plate's
                ' far face itself and its 0.00635 thickness straddles that face. Its x range is
                ' -1.25·DimPWD2 to -0.75·DimPWD2, or -0.15748 to -0.094488 with defaults. Its z is
                ' DimPHD measured from the origin, not from -DimDH/2 as for the other parts.
                translation = New Vector(-(DimPWD2.Value / 2) / 2 - DimPWD2.Value, 0.0031750000000000003 + DimDL.Value - (DimDL.Value - (DimDL.Value / 1.5 + DimDL.Value / 32) - DimDL.Value / 12 * 2 - DimDL.Value / 32) - 0.0031750000000000003, DimPHD.Value)
                eulerAngles = New Vector(0.0, 0.0, 0.0)
                transformationMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
                transformationMatrix = localMatrix * transformationMatrix

                'set active matrix
                helper.SetActiveMatrix(New Matrix4X4())

                'create the line string representing base of the U shape
                Dim ctrlPoints As Collection(Of Position)
                Dim lineString As LineString3d
                ctrlPoints = New Collection(Of Position)()
                ' The window profile is DimPWD/4 tall in z while its sweep length uses DimPWD2/2,
                ' the reverse of the pairing used by the operating base.
                ctrlPoints.Add(New Position(0.0, -0.0031750000000000003, -(DimPWD.Value / 4) / 2, False))
                ctrlPoints.Add(New Position(0.0, 0.0031750000000000003, -(DimPWD.Value / 4) / 2, False))
                ctrlPoints.Add(New Position(0.0, 0.0031750000000000003, (DimPWD.Value / 4) / 2, False))
                ctrlPoints.Add(New Position(0.0, -0.0031750000000000003, (DimPWD.Value / 4) / 2, False))
                ctrlPoints.Add(New Position(0.0, -0.0031750000000000003, -(DimPWD.Value / 4) / 2, False))
                lineString = New LineString3d(ctrlPoints)

                'create the U shape by projecting the line string along x
                Dim projection1 As Geometry3d
                projection1 = New Projection3d(lineString, New Vector(1.0, 0.0, 0.0), DimPWD2.Value / 2, True)

                'Transform base of U shape to correct orientation
                projection1.Transform(transformationMatrix)
                'output body of U shape
                SimplePhysical.Outputs("Window") = projection1

            End If

            translation = New Vector(0.0, 0.0, 0.0)
            eulerAngles = New Vector(PI, PI, 0.0)
            localMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0.0, 0.0, 0.0)
            eulerAngles = New Vector(PI, PI, 0.0)
            localMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0.0, 0.0, 0.0)
            eulerAngles = New Vector(PI, PI, 0.0)
            localMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0.0, 0.0, 0.0)
            eulerAngles = New Vector(PI, PI, 0.0)
            localMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0.0, 0.0, 0.0)
            eulerAngles = New Vector(PI, PI, 0.0)
            localMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

            translation = New Vector(0.0, 0.0, 0.0)
            eulerAngles = New Vector(PI, PI, 0.0)
            localMatrix = CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)

        Catch ex As Exception

            ' Throw with no operand rethrows the caught exception with its original stack trace,
            ' so a geometry failure reaches the caller unchanged.
            Throw

        End Try

    End Sub


    ''' <summary>
    ''' Keeps the datum point and the three cable ports in step with the current inputs. For each
    ''' output: skip it if the user deleted it, create it if it does not exist, or otherwise
    ''' re-place it unless the user controls its behaviour. Then allow independent deletion only
    ''' while the user controls it. EvaluateWeightCG is called last.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()
        Try

            ' This assignment must come first, because the CreateCablePort and EvaluateCablePort
            ' routines read _equipment.Part and _equipment.Matrix; the cast throws if the
            ' occurrence is not Equipment, and the Catch rethrows the exception.
            _equipment = CType(Occurrence, Equipment)

            'DatumPoints 
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A new output is created already placed, because each Create routine calls its
                ' matching Evaluate routine before returning.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    ' User-controlled outputs are left where the user put them; only
                    ' system-controlled outputs are re-placed from the current inputs.
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' The flag is set after creation or update, so a freshly created output gets it
                ' from its own current state.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            'Cable Port1
            If Not CablePort1.HasBeenDeletedByUser Then
                ' Same create, re-place and flag sequence as the datum point; the three port
                ' blocks differ only in which Create and Evaluate pair they call.
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            'Cable Port2
            If Not CablePort2.HasBeenDeletedByUser Then
                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            'Cable Port3
            If Not CablePort3.HasBeenDeletedByUser Then
                If CablePort3.Output Is Nothing Then
                    CablePort3.Output = CreateCablePort3()
                ElseIf Not IsBehaviorControlledByUser(CablePort3.Output) Then
                    EvaluateCablePort3(CablePort3.Output)
                End If
                CablePort3.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort3.Output)
            End If

            'Weight CG
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception

            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Creates cable port 1 for the equipment's part number and places it through
    ''' EvaluateCablePort1, so creation and later updates share one placement rule.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        ' The second argument is the port index, 1, 2 or 3 in the three Create routines.
        Dim port As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        'Add the ReferenceGeometry
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim businessObject As BusinessObject = port
        EvaluateCablePort1(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Places port 1 at local (DimGenD1, -DimGenB1, -DimDH/2.3), the z the body profile uses for
    ''' its lower edge; defaults give (0.0127, -0.10668, -0.326666). The local matrix is a quarter
    ''' turn about y: the half angles give q0 = q2 = 0.7071, so index 2 = -2·q0·q2 = -1 and the
    ''' local x axis becomes (0, 0, -1) up to rounding.
    ''' </summary>
    Private Sub EvaluateCablePort1(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.DistributionPort
        Dim translation As New Vector(DimGenD1.Value, -DimGenB1.Value, -(DimDH.Value / 1.15) / 2)
        Dim eulerAngles As New Vector(0.0, PI / 2, 0.0)
        ' The equipment's matrix is combined with the local one so the port follows the
        ' equipment's position and orientation; the port's location is the product's origin and
        ' its normal is the product's x axis.
        Dim newTransMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        port.Location = newTransMatrix.Origin
        port.NormalVector = newTransMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Identical to CreateCablePort1 except for port index 2 and the call to EvaluateCablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        'Add the ReferenceGeometry
        port.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim businessObject As BusinessObject = port
        EvaluateCablePort2(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Same as port 1 but at y = -DimGenA1, so ports 1 and 2 share x and z and differ only in y;
    ''' defaults put this port at (0.0127, -0.2159, -0.326666).
    ''' </summary>
    Private Sub EvaluateCablePort2(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.DistributionPort
        Dim translation As New Vector(DimGenD1.Value, -DimGenA1.Value, -(DimDH.Value / 1.15) / 2)
        Dim eulerAngles As New Vector(0.0, PI / 2, 0.0)
        Dim newTransMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        port.Location = newTransMatrix.Origin
        port.NormalVector = newTransMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Identical to CreateCablePort1 except for port index 3 and the call to EvaluateCablePort3.
    ''' </summary>
    Private Function CreateCablePort3() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 3, _equipment, False)
        'Add the ReferenceGeometry
        port.PortConstraint.ReferenceGeometry = CablePort3.Output
        Dim businessObject As BusinessObject = port
        EvaluateCablePort3(businessObject)
        Return businessObject
    End Function

    ''' <summary>
    ''' Port 3 takes its x and y from DimGenE1 and DimGenC1, giving (0.17145, -0.1016, -0.326666)
    ''' with defaults, and has the same local normal (0, 0, -1) as the other two ports.
    ''' </summary>
    Private Sub EvaluateCablePort3(ByVal businessObject As BusinessObject)
        Dim port As CablePort = CType(businessObject, CablePort)
        port.PortConstraint.PortPlacementType = PortPlacementType.DistributionPort
        Dim translation As New Vector(DimGenE1.Value, -DimGenC1.Value, -(DimDH.Value / 1.15) / 2)
        Dim eulerAngles As New Vector(0.0, PI / 2, 0.0)
        Dim newTransMatrix As Matrix4X4 = _equipment.Matrix * CType(GetTransformationMatrix(translation, eulerAngles), Matrix4X4)
        port.Location = newTransMatrix.Origin
        port.NormalVector = newTransMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum shape at the local origin, tagged with the CenterGravity aspect, then runs
    ''' EvaluateDatumPoint1 so that creation and update set the same position.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject

        Dim datumPoint1Position As Position = New Position(0.0, 0.0, 0.0)
        Dim shape As GenericShape = CreateDatumShape("DatumPoint1", AspectID.CenterGravity, AxisDirection.FromFirstPortToSecondPort, datumPoint1Position, False)

        Dim businessObject As BusinessObject = shape
        EvaluateDatumPoint1(businessObject)
        Return businessObject

    End Function

    ''' <summary>
    ''' Re-pins the datum shape to its parent's origin on every evaluation; no input changes its
    ''' position.
    ''' </summary>
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)
        Dim shape As GenericShape = CType(businessObject, GenericShape)
        Dim tempPosition As Position = New Position(0.0, 0.0, 0.0)
        SetChildPositonRelativeToParent(shape, tempPosition)
    End Sub


    ''' <summary>
    ''' Thin wrapper that returns the arctangent in radians, between -PI/2 and PI/2.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' Plain data holder that, when constructed, copies a PipePortDef's end, flange, size, rating
    ''' and wall values into public fields.
    ''' </summary>
    Private Class PipingPort
        Sub New(ByVal pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)
            With pipePortDef
                Me.EndPractice = .EndPractice
                Me.EndPreparation = .EndPreparation
                Me.EndStandard = .EndStandard
                Me.FlangeOrHubOutsideDiameter = .FlangeOrHubOutsideDiameter
                Me.FlangeOrHubThickness = .FlangeOrHubThickness
                Me.FlangeOrMechanicalGrooveWidth = .FlangeOrMechanicalGrooveWidth
                Me.FlangeProjectionOrSocketOffset = .FlangeProjectionOrSocketOffset

                ' FlangeProjection and SeatingDepth are copied only for termination class 5 and
                ' set to zero for any other class; the combined source fields are still copied
                ' unchanged into FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth.
                If .TerminationClass = 5 Then
                    Me.FlangeProjection = .FlangeProjectionOrSocketOffset
                    Me.SeatingDepth = .SeatingOrGrooveOrSocketDepth
                Else
                    Me.FlangeProjection = 0.0
                    Me.SeatingDepth = 0.0
                End If

                ' FlowDirection is converted with CInt and then widened into the Int64 field.
                Me.FlowDirection = CInt(.FlowDirection)
                Me.ID = .Id
                Me.LinerThicknessAtFaceOfFlange = .LinerThicknessAtFaceOfFlange
                Me.LinerThicknessAtInsideDiameter = .LinerThicknessAtInsideDiameter
                ' NPD keeps only the numeric size, and the unit is stored separately in
                ' NPDUnitType.
                Me.NPD = .NPD.Size
                Me.NPDUnitType = .NPD.Units
                Me.PipingInsideDiameter = .PipingInsideDiameter
                Me.PipingOutsideDiameter = .PipingOutsideDiameter
                Me.PipingPointBasis = .PipingPointBasis

                Me.PortIndex = .PortIndex
                Me.PressureRating = .PressureRating
                Me.RaisedFaceOrSocketDiameter = .RaisedFaceOrSocketDiameter
                Me.RatingPractice = .RatingPractice
                Me.ReinforcedWallThickness = .ReinforcedWallThickness

                Me.SchedulePractice = .SchedulePractice
                Me.ScheduleThickness = .ScheduleThickness
                Me.SeatingOrGrooveOrSocketDepth = .SeatingOrGrooveOrSocketDepth
                Me.TerminationClass = .TerminationClass
                Me.TerminationSubClass = .TerminationSubClass

                Me.WallThicknessOrGrooveSetback = .WallThicknessOrGrooveSetback

            End With
        End Sub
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

    End Class


#Region "ICustomWeightCG"

    ''' <summary>
    ''' Implements ICustomWeightCG; EvaluateAssembly calls it last with the occurrence, after the
    ''' datum point and ports have been settled.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub

#End Region
End Class
