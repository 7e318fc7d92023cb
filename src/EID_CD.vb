' Builds a parametric equipment symbol from nine dimension inputs: ConstructOutputs creates the
' solid graphics, and EvaluateAssembly creates or refreshes a datum point and two cable ports.
' Every placement goes through GetTransformationMatrix, which turns a translation and three Euler
' angles into a 4x4 rigid matrix. Each part is built in a local frame, transformed by that matrix
' (combined with a group matrix, matRot), and stored under a fixed name in the physical aspect.
' EvaluateAssembly must first store the occurrence in _equipment, because the port methods read
' its part number and matrix. Both ports are placed with the equipment matrix times a local
' matrix, so they move with the equipment, and their offsets match the two ends of the conduit
' cylinder.
Option Strict On
Imports System
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle.Services
Imports System.Math
Imports Ingr.SP3D.Equipment.Middle

''' <summary>
''' Output caching is requested for the symbol. VariableOutputs fits the code below, where the set
''' of named physical outputs changes with the inputs: most parts are written only when a size
''' derived from DimA, DimB, DimC or DimE is positive.
''' </summary>
<CacheOption(CacheOptionType.Cached), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class EID_CD

    Inherits EquipmentAssemblyDefinition
    Implements ICustomWeightCG


    'Reference to Equipment 
    Private _equipment As Equipment

    ''' <summary>
    ''' The catalog part is input 1 and the nine dimensions are inputs 2 to 9. Each attribute gives
    ''' index, name, description and default value, and ConstructOutputs reads every dimension
    ''' through .Value.
    ''' </summary>
    <InputCatalogPart(1)> Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' DimA drives the sizes and offsets along X. The body boxes, prisms and switch parts sit at
    ''' fractions of A between 0 and -A, and every bolt, mount box and mount cylinder is 0.05A
    ''' thick.
    ''' </summary>
    <InputDouble(2, "DimA", "A", 0.335026)> Public DimA As InputDouble
    ''' <summary>
    ''' DimB is used only by the mounting hardware: each group is placed at y = -B/2 before its
    ''' group transform, and each mount box is swept 0.2B.
    ''' </summary>
    <InputDouble(3, "DimB", "B", 0.379476)> Public DimB As InputDouble
    ''' <summary>
    ''' Half of DimBoltDia is the bolt radius; 6 times it, halved, is both the mount cylinder radius
    ''' and the half-height of each mount box, so these two parts share their outer extent in Z.
    ''' </summary>
    <InputDouble(4, "DimBoltDia", "Mounting Holes", 0.008636)> Public DimBoltDia As InputDouble
    ''' <summary>
    ''' DimC sets the Y widths of the body boxes and prisms, the C/2 side offset of the two small
    ''' body blocks, and the 0.45C length of the switch box.
    ''' </summary>
    <InputDouble(5, "DimC", "C", 0.442976)> Public DimC As InputDouble
    ''' <summary>
    ''' DimConDia halved is the conduit cylinder radius; quartered, it is both the switch cylinder
    ''' radius and the switch box half-height.
    ''' </summary>
    <InputDouble(6, "DimConDia", "Control Conduit Diameter", 0.0762)> Public DimConDia As InputDouble
    ''' <summary>
    ''' DimD only sets the D/2 offset in Z of the mounting hardware.
    ''' </summary>
    <InputDouble(7, "DimD", "Transformer Depth", 0.4445)> Public DimD As InputDouble
    ''' <summary>
    ''' DimE sets the Z heights of the body boxes and prisms and the conduit cylinder length, and
    ''' both cable port offsets in Z come from it.
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.747776)> Public DimE As InputDouble
    ''' <summary>
    ''' DimF, negated, is the X offset shared by the conduit cylinder and both cable ports.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.127)> Public DimF As InputDouble
    ''' <summary>
    ''' EvaluateAssembly re-evaluates an existing output, whether this datum point or either port
    ''' below, only when IsBehaviorControlledByUser is False for it.
    ''' </summary>
    <AssemblyOutput(1, "DatumPoint1"), CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.AlwaysComputed)> Public DatumPoint1 As AssemblyOutput
    <AssemblyOutput(2, "CablePort1"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ComputedByUser)> Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2"), CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.ComputedByUser)> Public CablePort2 As AssemblyOutput
    ''' <summary>
    ''' Every solid from ConstructOutputs is stored in this aspect's Outputs under a fixed string
    ''' key, and a guarded key is written only when its condition holds.
    ''' </summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> Public SimplePhysical As AspectDefinition

    ''<summary>
    ''   Function to generate a matrix transformation from the translation and euler angle values.
    ''</summary>
    ''<param name="translation">The translation to be applied.</param>
    ''<param name="eulerAngles">The euler angle values to be applied.</param>
    ''<returns>The transformation matrix which is a combination of the translation and euler angle values.</returns>

    Private Function GetTransformationMatrix(translation As Vector, eulerAngles As Vector) As Object


        ' The three Euler angles become a unit quaternion (X, Y, Z, W) built from half-angle sines
        ' and cosines. For example, eulerAngles (0, PI, 0) gives a Y half-angle of PI/2, so
        ' sinAngleY = 1, cosAngleY ≈ 0, and the quaternion is (0, 1, 0, ~0).
        Dim sinAngleY As Double = System.Math.Sin(eulerAngles.Y / 2.0)
        Dim cosAngleY As Double = System.Math.Cos(eulerAngles.Y / 2.0)
        Dim sinAngleZ As Double = System.Math.Sin(eulerAngles.Z / 2.0)
        Dim cosAngleZ As Double = System.Math.Cos(eulerAngles.Z / 2.0)
        Dim sinAngleX As Double = System.Math.Sin(eulerAngles.X / 2.0)
        Dim cosAngleX As Double = System.Math.Cos(eulerAngles.X / 2.0)
        ' These two products are shared by the X and W components below.
        Dim cosAngleYcosAngleZ As Double = cosAngleY * cosAngleZ
        Dim sinAngleYsinAngleZ As Double = sinAngleY * sinAngleZ

        ' With all angles zero only W = 1 survives, so a zero rotation and zero translation return
        ' the identity; ConstructOutputs relies on that whenever it resets matRot.
        Dim X As Double = sinAngleX * cosAngleYcosAngleZ - cosAngleX * sinAngleYsinAngleZ
        Dim Y As Double = cosAngleX * sinAngleY * cosAngleZ + sinAngleX * cosAngleY * sinAngleZ
        Dim Z As Double = cosAngleX * cosAngleY * sinAngleZ - sinAngleX * sinAngleY * cosAngleZ
        Dim W As Double = cosAngleX * cosAngleYcosAngleZ + sinAngleX * sinAngleYsinAngleZ

        ' The squares and pairwise products feed the rotation entries. Because the quaternion has
        ' unit length, W²+X²-Y²-Z² equals the usual 1-2(Y²+Z²).
        Dim WSquare As Double = W * W
        Dim XSquare As Double = X * X
        Dim YSquare As Double = Y * Y
        Dim ZSquare As Double = Z * Z
        Dim YTimesZ As Double = Y * Z
        Dim XTimesZ As Double = X * Z
        Dim XTimesY As Double = X * Y
        Dim WTimesX As Double = W * X
        Dim WTimesY As Double = W * Y
        Dim WTimesZ As Double = W * Z
        ' The translation is copied unchanged into entries 12 to 14.
        Dim C30 As Double = translation.X
        Dim C31 As Double = translation.Y
        Dim C32 As Double = translation.Z


        ' Entries 0-2, 4-6 and 8-10 are the first, second and third rotated axis vectors. For (0,
        ' PI, 0): c0 = -1, c5 = 1, c10 = -1, a half-turn about Y mapping (x, y, z) to (-x, y, -z).
        ' For (0, PI/2, 0) the quaternion is (0, 0.7071, 0, 0.7071), giving c0..c2 = (0, 0, -1)
        ' and c8..c10 = (1, 0, 0).
        Dim c0 As Double = WSquare + XSquare - YSquare - ZSquare
        Dim c1 As Double = 2.0 * XTimesY + 2.0 * WTimesZ
        Dim c2 As Double = 2.0 * XTimesZ - 2.0 * WTimesY
        ' Entries 3, 7 and 11 stay zero and entry 15 is one, so the result is a rigid transform
        ' with no scaling or projective part.
        Dim c3 As Double = 0.0
        Dim c4 As Double = 2.0 * XTimesY - 2.0 * WTimesZ
        Dim c5 As Double = WSquare - XSquare + YSquare - ZSquare
        Dim c6 As Double = 2.0 * YTimesZ + 2.0 * WTimesX
        Dim c7 As Double = 0.0
        Dim c8 As Double = 2.0 * XTimesZ + 2.0 * WTimesY
        Dim c9 As Double = 2.0 * YTimesZ - 2.0 * WTimesX
        Dim c10 As Double = WSquare - XSquare - YSquare + ZSquare
        Dim c11 As Double = 0.0
        Dim c12 As Double = C30
        Dim c13 As Double = C31
        Dim c14 As Double = C32
        Dim c15 As Double = 1.0

        ' Entries are written by flat index in the same order as c0 to c15, so the layout above
        ' carries over unchanged.
        Dim retMatrix As New Matrix4X4()

        retMatrix.SetIndexValue(0, c0)
        retMatrix.SetIndexValue(1, c1)
        retMatrix.SetIndexValue(2, c2)
        retMatrix.SetIndexValue(3, c3)
        retMatrix.SetIndexValue(4, c4)
        retMatrix.SetIndexValue(5, c5)
        retMatrix.SetIndexValue(6, c6)
        retMatrix.SetIndexValue(7, c7)
        retMatrix.SetIndexValue(8, c8)
        retMatrix.SetIndexValue(9, c9)
        retMatrix.SetIndexValue(10, c10)
        retMatrix.SetIndexValue(11, c11)
        retMatrix.SetIndexValue(12, c12)
        retMatrix.SetIndexValue(13, c13)
        retMatrix.SetIndexValue(14, c14)
        retMatrix.SetIndexValue(15, c15)

        ' The return type is Object, so every caller DirectCasts the result back to Matrix4X4,
        ' which Option Strict requires.
        Return retMatrix

    End Function
    ''' <summary>
    ''' Builds the physical outputs of the symbol.
    ''' </summary>

    Protected Overrides Sub ConstructOutputs()
        ' Geometry helper calls and input reads all run inside this Try; its Catch at the end
        ' rethrows, so no failure is swallowed here.
        Try
            Dim symbolGeometryHelper As SymbolGeometryHelper
            ' One helper instance creates every cylinder and trapezoid. Before each part its
            ' active matrix is replaced with a freshly constructed Matrix4X4, so each part's
            ' placement comes from its own Transform call and not from state left by the previous
            ' part.
            symbolGeometryHelper = New SymbolGeometryHelper
            ' Assembly PDS Graphic
            Dim mat As New Matrix4X4
            ' matTemp holds the per-part matrix for the body and conduit parts. matTemp1 to
            ' matTemp3 serve the first three bolt groups, and matTemp4 serves the fourth group and
            ' the switch parts.
            Dim matRot As New Matrix4X4
            Dim matTemp As New Matrix4X4
            Dim matTemp1 As New Matrix4X4
            Dim matTemp2 As New Matrix4X4
            Dim matTemp3 As New Matrix4X4
            Dim matTemp4 As New Matrix4X4
            Dim translateXaxis As New Vector(0.0, 0.0, 0.0)
            Dim rotation1 As New Vector(0.0, 0.0, 0.0)
            ' A zero translation and zero angles give the identity, so the body boxes, prisms and
            ' conduit cylinder are placed by their own matrices alone.
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)


            'FIRST CONDITION ON BODY
            If (((DimA.Value * 0.45) > 0)) Then
                ' The guard DimA * 0.45 > 0 is simply DimA > 0; for zero or negative DimA,
                ' BodyBox1 is not written. The half-turn about Y turns the +X sweep into -X, so
                ' with the -0.15A shift the box spans x = -0.15A to -0.6A, about -0.0503 to
                ' -0.2010 with the default A.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimA.Value * 0.15
                partsTranslate(1) = 0
                partsTranslate(2) = 0

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                ' matRot is the identity here, so this product equals matTemp.
                matTemp = matRot * matTemp
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim boxDistribution As New Collection(Of Position)
                ' A closed five-point rectangle in the YZ plane, centred on the origin; the fifth
                ' point repeats the first. It is 0.8C wide and 0.9E high and is symmetric in Z, so
                ' the Z flip of the half-turn leaves the section unchanged.
                boxDistribution.Add(New Position(0.0, -(DimC.Value * 0.8) / 2, -(DimE.Value * 0.9) / 2, False)) 'bottom left 1
                boxDistribution.Add(New Position(0.0, (DimC.Value * 0.8) / 2, -(DimE.Value * 0.9) / 2, False)) 'bottom right 
                boxDistribution.Add(New Position(0.0, (DimC.Value * 0.8) / 2, (DimE.Value * 0.9) / 2, False)) 'top right 
                boxDistribution.Add(New Position(0.0, -(DimC.Value * 0.8) / 2, (DimE.Value * 0.9) / 2, False)) 'top left
                boxDistribution.Add(New Position(0.0, -(DimC.Value * 0.8) / 2, -(DimE.Value * 0.9) / 2, False)) 'bottom left 2

                ' The sweep is along local +X by the same 0.45A tested in the guard; the final
                ' True is passed straight to the Projection3d constructor.
                Dim BodyBox1 As Projection3d = New Projection3d(New LineString3d(boxDistribution), _
                                                                New Vector(1, 0, 0), _
                                                                ((DimA.Value * 0.45)), _
                                                                True)


                BodyBox1.Transform(matTemp)
                SimplePhysical.Outputs("BodyBox1") = BodyBox1
            End If

            'SECOND CONDITION ON BODY
            If (((DimA.Value * 0.15) > 0)) Then
                ' BodyBox2 uses the full C by E section and is 0.15A long. Placed at -0.6A and
                ' flipped, it spans x = -0.6A to -0.75A, directly after BodyBox1.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimA.Value * 0.6
                partsTranslate(1) = 0
                partsTranslate(2) = 0

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp = matRot * matTemp
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim boxDistribution As New Collection(Of Position)
                boxDistribution.Add(New Position(0.0, -DimC.Value / 2, -DimE.Value / 2, False)) 'bottom left 1
                boxDistribution.Add(New Position(0.0, DimC.Value / 2, -DimE.Value / 2, False)) 'bottom right 
                boxDistribution.Add(New Position(0.0, DimC.Value / 2, DimE.Value / 2, False)) 'top right 
                boxDistribution.Add(New Position(0.0, -DimC.Value / 2, DimE.Value / 2, False)) 'top left
                boxDistribution.Add(New Position(0.0, -DimC.Value / 2, -DimE.Value / 2, False)) 'bottom left 2

                Dim BodyBox2 As Projection3d = New Projection3d(New LineString3d(boxDistribution), _
                                                                New Vector(1, 0, 0), _
                                                                ((DimA.Value * 0.15)), _
                                                                True)


                BodyBox2.Transform(matTemp)
                SimplePhysical.Outputs("BodyBox2") = BodyBox2
            End If

            'THIRD CONDITION ON BODY
            If (((DimA.Value * 0.2) > 0)) Then
                ' BodyBox3 and BodyBox4 are identical small blocks, 0.1C by 0.15E in section and
                ' 0.2A long, that differ only in the sign of their Z offset. Here x = -0.6A +
                ' 0.025A = -0.575A; y = C/2 puts the block centre on the +Y face of the full
                ' section; z = -0.075E + 0.425E = 0.35E, about 0.2617 with the default E.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimA.Value * 0.6 + DimA.Value * 0.025
                partsTranslate(1) = DimC.Value / 2
                partsTranslate(2) = -DimE.Value * 0.15 / 2 + DimE.Value * 0.85 / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp = matRot * matTemp
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim boxDistribution As New Collection(Of Position)
                ' This small section is centred on the block's own origin, so the translation
                ' above alone sets its centre.
                boxDistribution.Add(New Position(0.0, -(DimC.Value * 0.1) / 2, -(DimE.Value * 0.15) / 2, False)) 'bottom left 1
                boxDistribution.Add(New Position(0.0, (DimC.Value * 0.1) / 2, -(DimE.Value * 0.15) / 2, False)) 'bottom right 
                boxDistribution.Add(New Position(0.0, (DimC.Value * 0.1) / 2, (DimE.Value * 0.15) / 2, False)) 'top right 
                boxDistribution.Add(New Position(0.0, -(DimC.Value * 0.1) / 2, (DimE.Value * 0.15) / 2, False)) 'top left
                boxDistribution.Add(New Position(0.0, -(DimC.Value * 0.1) / 2, -(DimE.Value * 0.15) / 2, False)) 'bottom left 2

                Dim BodyBox3 As Projection3d = New Projection3d(New LineString3d(boxDistribution), _
                                                                New Vector(1, 0, 0), _
                                                                ((DimA.Value * 0.2)), _
                                                                True)


                BodyBox3.Transform(matTemp)
                SimplePhysical.Outputs("BodyBox3") = BodyBox3
            End If

            'FOURTH CONDITION ON BODY
            If (((DimA.Value * 0.2) > 0)) Then
                ' This block mirrors BodyBox3 in Z, since 0.075E - 0.425E = -0.35E. The guard is
                ' the same expression as BodyBox3's, so both blocks appear or neither does.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimA.Value * 0.6 + DimA.Value * 0.025
                partsTranslate(1) = DimC.Value / 2
                partsTranslate(2) = DimE.Value * 0.15 / 2 - DimE.Value * 0.85 / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp = matRot * matTemp
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim boxDistribution As New Collection(Of Position)
                boxDistribution.Add(New Position(0.0, -(DimC.Value * 0.1) / 2, -(DimE.Value * 0.15) / 2, False)) 'bottom left 1
                boxDistribution.Add(New Position(0.0, (DimC.Value * 0.1) / 2, -(DimE.Value * 0.15) / 2, False)) 'bottom right 
                boxDistribution.Add(New Position(0.0, (DimC.Value * 0.1) / 2, (DimE.Value * 0.15) / 2, False)) 'top right 
                boxDistribution.Add(New Position(0.0, -(DimC.Value * 0.1) / 2, (DimE.Value * 0.15) / 2, False)) 'top left
                boxDistribution.Add(New Position(0.0, -(DimC.Value * 0.1) / 2, -(DimE.Value * 0.15) / 2, False)) 'bottom left 2

                Dim BodyBox4 As Projection3d = New Projection3d(New LineString3d(boxDistribution), _
                                                                New Vector(1, 0, 0), _
                                                                ((DimA.Value * 0.2)), _
                                                                True)


                BodyBox4.Transform(matTemp)
                SimplePhysical.Outputs("BodyBox4") = BodyBox4
            End If

            'BODY PRISM 1
            Dim bodyPrism1 As Boolean = True
            ' Neither body prism is guarded, so both are always written, even when DimA is zero.
            ' BodyPrism1 is placed at x = -0.05A with the same Y half-turn as the boxes and is
            ' 0.1A high.
            Dim partsTranslateBP1(0 To 2) As Double
            Dim partsRotateBP1(0 To 2) As Double

            partsTranslateBP1(0) = -DimA.Value * 0.05
            partsTranslateBP1(1) = 0
            partsTranslateBP1(2) = 0

            partsRotateBP1(0) = 0
            partsRotateBP1(1) = PI
            partsRotateBP1(2) = 0

            Dim translateBP1 As New Vector(partsTranslateBP1(0), partsTranslateBP1(1), partsTranslateBP1(2))
            Dim rotationBP1 As New Vector(partsRotateBP1(0), partsRotateBP1(1), partsRotateBP1(2))
            matTemp = DirectCast(GetTransformationMatrix(translateBP1, rotationBP1), Matrix4X4)
            matTemp = matRot * matTemp
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            ' The bottom, 0.8C by 0.9E, equals BodyBox1's section, and the top narrows to 0.7C by
            ' 0.85E. With the defaults the bottom is about 0.3544 by 0.6730, the top 0.3101 by
            ' 0.6356, and the height 0.0335.
            Dim BD1 As Double = (DimC.Value * 0.8) 'width of bottom
            Dim BD2 As Double = (DimE.Value * 0.9) 'length of bottom
            Dim TD1 As Double = (DimC.Value * 0.7) 'width of top
            Dim TD2 As Double = (DimE.Value * 0.85) 'length of top
            Dim H As Double = DimA.Value * 0.1 'height

            'PDS component Prism
            Dim trapezoid1 As Projection3d = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, TD1, TD2, BD1, BD2, H, bodyPrism1)
            ' CreateTrapezoid receives the top dimensions before the bottom ones. Its result is
            ' re-oriented by this fixed matrix, which has a single 1 in each row and column: it
            ' only permutes axes, without scaling. It is combined with matTemp in the one
            ' Transform call.
            Dim trapezoid1Ortho As New Matrix4X4(New Double() {0.0, 1.0, 0.0, 0.0, _
                                                               0.0, 0.0, 1.0, 0.0, _
                                                               1.0, 0.0, 0.0, 0.0, _
                                                               0.0, 0.0, 0.0, 1.0}, True)

            ' The order matters: matTemp * ortho and ortho * matTemp differ whenever matTemp is
            ' not the identity.
            trapezoid1.Transform(matTemp * trapezoid1Ortho)

            SimplePhysical.Outputs("BodyPrism1") = trapezoid1

            'BODY PRISM 2
            Dim bodyPrism2 As Boolean = True
            ' BodyPrism2 is the reverse taper, placed at -0.75A where BodyBox2 ends. Its top, 0.8C
            ' by 0.9E, again matches BodyBox1's section, and its bottom is 0.75C by 0.875E, with
            ' height 0.1A.
            Dim partsTranslateBP2(0 To 2) As Double
            Dim partsRotateBP2(0 To 2) As Double

            partsTranslateBP2(0) = -DimA.Value * 0.75
            partsTranslateBP2(1) = 0
            partsTranslateBP2(2) = 0

            partsRotateBP2(0) = 0
            partsRotateBP2(1) = PI
            partsRotateBP2(2) = 0

            Dim translateBP2 As New Vector(partsTranslateBP2(0), partsTranslateBP2(1), partsTranslateBP2(2))
            Dim rotationBP2 As New Vector(partsRotateBP2(0), partsRotateBP2(1), partsRotateBP2(2))
            matTemp = DirectCast(GetTransformationMatrix(translateBP2, rotationBP2), Matrix4X4)
            matTemp = matRot * matTemp
            symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
            Dim BD1BP2 As Double = (DimC.Value * 0.75) 'width of bottom
            Dim BD2BP2 As Double = (DimE.Value * 0.875) 'length of bottom
            Dim TD1BP2 As Double = (DimC.Value * 0.8) 'width of top
            Dim TD2BP2 As Double = (DimE.Value * 0.9) 'length of top
            Dim HBP2 As Double = DimA.Value * 0.1 'height

            'PDS component Prism
            Dim trapezoid2 As Projection3d = symbolGeometryHelper.CreateTrapezoid(OccurrenceConnection, TD1BP2, TD2BP2, BD1BP2, BD2BP2, HBP2, bodyPrism2)
            Dim trapezoid2Ortho As New Matrix4X4(New Double() {0.0, 1.0, 0.0, 0.0, _
                                                               0.0, 0.0, 1.0, 0.0, _
                                                               1.0, 0.0, 0.0, 0.0, _
                                                               0.0, 0.0, 0.0, 1.0}, True)

            trapezoid2.Transform(matTemp * trapezoid2Ortho)

            SimplePhysical.Outputs("BodyPrism2") = trapezoid2

            'FIRST CONDITION ON CONDUIT CYLINDER
            If (((((DimE.Value * 0.4625) + (DimE.Value / 2)) > 0))) Then
                ' The guard is 0.9625E > 0, so it only tests that E is positive. The translation
                ' (-F, 0, 0.4625E) and rotation (0, PI/2, 0) are exactly those of
                ' EvaluateCablePort1. The length 0.4625E + 0.5E is the distance between the Z
                ' offsets of CablePort1 (0.4625E) and CablePort2 (-0.5E), about 0.7197 with the
                ' default E.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimF.Value
                partsTranslate(1) = 0
                partsTranslate(2) = (DimE.Value * 0.925) / 2

                partsRotate(0) = 0
                partsRotate(1) = PI / 2
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp = matRot * matTemp
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                ' The radius is half of DimConDia, 0.0381 with the default.
                Dim ConduitCylinder1 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimConDia.Value / 2), ((DimE.Value * 0.4625) + (DimE.Value / 2)))


                ConduitCylinder1.Transform(matTemp)
                SimplePhysical.Outputs("ConduitCylinder1") = ConduitCylinder1
            End If

            ' matRot is reset to the identity before the first bolt group. The mounting hardware
            ' is then built in four groups: each group sets matRot and then builds a bolt, a mount
            ' box and a mount cylinder from the same local placements, so the groups differ only
            ' in matRot.
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)

            'First Condition on Bolt cylinder
            If (((DimA.Value * 0.05) > 0)) Then
                ' The bolt and mount cylinder guards test DimA * 0.05 > 0, and the mount box guard
                ' tests DimB * 0.2 > 0. All three share the local point (0, -B/2, D/2), which is
                ' (0, -0.189738, 0.22225) with the defaults.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = 0
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                ' Bolt1 gets its own half-turn about Y. It is a cylinder of radius BoltDia/2 and
                ' length 0.05A, 0.004318 and about 0.01675 with the defaults.
                matTemp1 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp1 = matRot * matTemp1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim Bolt1 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value / 2), (DimA.Value * 0.05))


                Bolt1.Transform(matTemp1)
                SimplePhysical.Outputs("Bolt1") = Bolt1
            End If

            'First Condition on first BOX
            If (((DimB.Value * 0.2) > 0)) Then
                ' The profile is 0.05A by 6·BoltDia in YZ and is swept 0.2B along X. The
                ' quarter-turn (0, 0, PI/2) maps (x, y, z) to (-y, x, z), so the sweep runs along
                ' +Y. After the shift by (-0.025A, -B/2, D/2), the box covers x = -0.05A..0, y =
                ' -0.5B..-0.3B and z = D/2 ± 3·BoltDia under the identity group matrix.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimA.Value * 0.05 / 2
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = 0
                partsRotate(2) = PI / 2

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp1 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp1 = matRot * matTemp1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim boxDistribution As New Collection(Of Position)
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom left 1
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom right 
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.05) / 2, (DimBoltDia.Value * 6) / 2, False)) 'top right 
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, (DimBoltDia.Value * 6) / 2, False)) 'top left
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom left 2

                Dim MountBox1 As Projection3d = New Projection3d(New LineString3d(boxDistribution), _
                                                                New Vector(1, 0, 0), _
                                                                ((DimB.Value * 0.2)), _
                                                                True)


                MountBox1.Transform(matTemp1)
                SimplePhysical.Outputs("MountBox1") = MountBox1
            End If


            'First Condition on Mount cylinder
            If (((DimA.Value * 0.05) > 0)) Then
                ' MountCylinder1 reuses the bolt's placement with radius 3·BoltDia, equal to the
                ' mount box half-height. Its length, 0.05A, equals the box thickness in X.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = 0
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp1 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp1 = matRot * matTemp1
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim MountCylinder1 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimBoltDia.Value * 6) / 2), (DimA.Value * 0.05))


                MountCylinder1.Transform(matTemp1)
                SimplePhysical.Outputs("MountCylinder1") = MountCylinder1
            End If

            ' Second group: a half-turn about Y plus a -0.05A shift along X. The half-turn maps
            ' (x, y, z) to (-x, y, -z), so the shared point (0, -B/2, D/2) becomes (0, -B/2,
            ' -D/2). The hardware's X span 0..-0.05A flips to 0..0.05A, which the -0.05A shift
            ' brings back to -0.05A..0.
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)


            'Second Condition on Bolt cylinder
            If (((DimA.Value * 0.05) > 0)) Then
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = 0
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                ' matTemp2 holds this group's part matrices; the local placements match the first
                ' group exactly.
                matTemp2 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp2 = matRot * matTemp2
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim Bolt2 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value / 2), (DimA.Value * 0.05))


                Bolt2.Transform(matTemp2)
                SimplePhysical.Outputs("Bolt2") = Bolt2
            End If

            'Second Condition on Mountbox
            If (((DimB.Value * 0.2) > 0)) Then
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimA.Value * 0.05 / 2
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = 0
                partsRotate(2) = PI / 2

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp2 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp2 = matRot * matTemp2
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim boxDistribution As New Collection(Of Position)
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom left 1
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom right 
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.05) / 2, (DimBoltDia.Value * 6) / 2, False)) 'top right 
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, (DimBoltDia.Value * 6) / 2, False)) 'top left
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom left 2

                Dim MountBox2 As Projection3d = New Projection3d(New LineString3d(boxDistribution), _
                                                                New Vector(1, 0, 0), _
                                                                ((DimB.Value * 0.2)), _
                                                                True)


                MountBox2.Transform(matTemp2)
                SimplePhysical.Outputs("MountBox2") = MountBox2
            End If


            'Second Condition on Mount cylinder
            If (((DimA.Value * 0.05) > 0)) Then
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = 0
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp2 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp2 = matRot * matTemp2
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim MountCylinder2 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimBoltDia.Value * 6) / 2), (DimA.Value * 0.05))


                MountCylinder2.Transform(matTemp2)
                SimplePhysical.Outputs("MountCylinder2") = MountCylinder2
            End If

            ' Third group: a half-turn about Z maps (x, y, z) to (-x, -y, z), moving the hardware
            ' from -B/2 to +B/2 on the same Z side. As in the second group, the -0.05A shift
            ' undoes the X flip so the hardware stays within x = -0.05A..0.
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)

            'Third Condition on Bolt cylinder
            If (((DimA.Value * 0.05) > 0)) Then
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = 0
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp3 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp3 = matRot * matTemp3
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim Bolt3 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value / 2), (DimA.Value * 0.05))


                Bolt3.Transform(matTemp3)
                SimplePhysical.Outputs("Bolt3") = Bolt3
            End If

            'Third Condition on Mountbox
            If (((DimB.Value * 0.2) > 0)) Then
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimA.Value * 0.05 / 2
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = 0
                partsRotate(2) = PI / 2

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp3 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp3 = matRot * matTemp3
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim boxDistribution As New Collection(Of Position)
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom left 1
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom right 
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.05) / 2, (DimBoltDia.Value * 6) / 2, False)) 'top right 
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, (DimBoltDia.Value * 6) / 2, False)) 'top left
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom left 2

                Dim MountBox3 As Projection3d = New Projection3d(New LineString3d(boxDistribution), _
                                                                New Vector(1, 0, 0), _
                                                                ((DimB.Value * 0.2)), _
                                                                True)


                MountBox3.Transform(matTemp3)
                SimplePhysical.Outputs("MountBox3") = MountBox3
            End If


            'Third Condition on Mount cylinder
            If (((DimA.Value * 0.05) > 0)) Then
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = 0
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp3 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp3 = matRot * matTemp3
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim MountCylinder3 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimBoltDia.Value * 6) / 2), (DimA.Value * 0.05))


                MountCylinder3.Transform(matTemp3)
                SimplePhysical.Outputs("MountCylinder3") = MountCylinder3
            End If

            ' Fourth group: angles (0, PI, PI) give the quaternion (-1, 0, 0, 0), a half-turn
            ' about X that maps (x, y, z) to (x, -y, -z). X is unchanged, so no shift is applied,
            ' and the point (0, -B/2, D/2) becomes (0, B/2, -D/2), diagonally opposite the first
            ' group.
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)

            'Fourth Condition on Bolt cylinder
            If (((DimA.Value * 0.05) > 0)) Then
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = 0
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp4 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp4 = matRot * matTemp4
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim Bolt4 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (DimBoltDia.Value / 2), (DimA.Value * 0.05))


                Bolt4.Transform(matTemp4)
                SimplePhysical.Outputs("Bolt4") = Bolt4
            End If

            'fourth Condition on Mountbox
            If (((DimB.Value * 0.2) > 0)) Then
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimA.Value * 0.05 / 2
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = 0
                partsRotate(2) = PI / 2

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp4 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp4 = matRot * matTemp4
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim boxDistribution As New Collection(Of Position)
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom left 1
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom right 
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.05) / 2, (DimBoltDia.Value * 6) / 2, False)) 'top right 
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, (DimBoltDia.Value * 6) / 2, False)) 'top left
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.05) / 2, -(DimBoltDia.Value * 6) / 2, False)) 'bottom left 2

                Dim MountBox4 As Projection3d = New Projection3d(New LineString3d(boxDistribution), _
                                                                New Vector(1, 0, 0), _
                                                                ((DimB.Value * 0.2)), _
                                                                True)


                MountBox4.Transform(matTemp4)
                SimplePhysical.Outputs("MountBox4") = MountBox4
            End If


            'fourth Condition on Mount cylinder
            If (((DimA.Value * 0.05) > 0)) Then
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = 0
                partsTranslate(1) = -DimB.Value / 2
                partsTranslate(2) = DimD.Value / 2

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp4 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp4 = matRot * matTemp4
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim MountCylinder4 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, ((DimBoltDia.Value * 6) / 2), (DimA.Value * 0.05))


                MountCylinder4.Transform(matTemp4)
                SimplePhysical.Outputs("MountCylinder4") = MountCylinder4
            End If

            ' The group matrix returns to the identity for the two switch parts.
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)


            'FIRST CONDITION ON SWITCH BOX
            If (((DimC.Value * 0.45) > 0)) Then
                ' The guard only tests C > 0. The SwitchBox1 profile is 0.1A by ConDia/2 in YZ,
                ' swept 0.45C. The quarter-turn (0, 0, -PI/2) maps (x, y, z) to (y, -x, z), so the
                ' sweep runs toward -Y (y = 0..-0.45C) and the 0.1A side lies along X. Shifted to
                ' x = 0.05A - A, the box covers x = -A..-0.9A.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = (DimA.Value * 0.1 / 2) - DimA.Value
                partsTranslate(1) = 0
                partsTranslate(2) = 0

                partsRotate(0) = 0
                partsRotate(1) = 0
                partsRotate(2) = -PI / 2

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp4 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp4 = matRot * matTemp4
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim boxDistribution As New Collection(Of Position)
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.1) / 2, -((DimConDia.Value) / 2) / 2, False)) 'bottom left 1
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.1) / 2, -((DimConDia.Value) / 2) / 2, False)) 'bottom right 
                boxDistribution.Add(New Position(0.0, (DimA.Value * 0.1) / 2, ((DimConDia.Value) / 2) / 2, False)) 'top right 
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.1) / 2, ((DimConDia.Value) / 2) / 2, False)) 'top left
                boxDistribution.Add(New Position(0.0, -(DimA.Value * 0.1) / 2, -((DimConDia.Value) / 2) / 2, False)) 'bottom left 2

                Dim SwitchBox1 As Projection3d = New Projection3d(New LineString3d(boxDistribution), _
                                                                New Vector(1, 0, 0), _
                                                                ((DimC.Value * 0.45)), _
                                                                True)


                SwitchBox1.Transform(matTemp4)
                SimplePhysical.Outputs("SwitchBox1") = SwitchBox1
            End If

            'FIRST CONDITION ON SWITCH CYLINDER
            If (((DimA.Value * 0.15) > 0)) Then
                ' SwitchCylinder1 has radius ConDia/4 (0.01905 with the default) and length 0.15A.
                ' It is placed at x = -0.85A with the same Y half-turn as the body parts.
                Dim partsTranslate(0 To 2) As Double
                Dim partsRotate(0 To 2) As Double

                partsTranslate(0) = -DimA.Value * 0.85
                partsTranslate(1) = 0
                partsTranslate(2) = 0

                partsRotate(0) = 0
                partsRotate(1) = PI
                partsRotate(2) = 0

                Dim translate As New Vector(partsTranslate(0), partsTranslate(1), partsTranslate(2))
                Dim rotation As New Vector(partsRotate(0), partsRotate(1), partsRotate(2))
                matTemp4 = DirectCast(GetTransformationMatrix(translate, rotation), Matrix4X4)
                matTemp4 = matRot * matTemp4
                symbolGeometryHelper.SetActiveMatrix(New Matrix4X4)
                Dim SwitchCylinder1 As Projection3d = symbolGeometryHelper.CreateCylinder(OccurrenceConnection, (((DimConDia.Value) / 2) / 2), (DimA.Value * 0.15))


                SwitchCylinder1.Transform(matTemp4)
                SimplePhysical.Outputs("SwitchCylinder1") = SwitchCylinder1
            End If


            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)

            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)

            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)

            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)

            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)

            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(-DimA.Value * 0.05, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, PI, PI)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)
            translateXaxis = New Vector(0.0, 0.0, 0.0)
            rotation1 = New Vector(0.0, 0.0, 0.0)
            matRot = DirectCast(GetTransformationMatrix(translateXaxis, rotation1), Matrix4X4)

        Catch ex As Exception
            ' A bare Throw rethrows the caught exception unchanged, keeping its original stack
            ' trace for the caller.
            Throw

        End Try
    End Sub

    ''<summary>
    ''    Creates and evaluates the assembly outputs: the datum point and the cable ports.
    ''</summary>

    Public Overrides Sub EvaluateAssembly()
        ' The DirectCast throws if Occurrence is not an Equipment. The result must be stored in
        ' _equipment before any port is created or evaluated, because the port methods read its
        ' part number and matrix. Outputs are then handled in a fixed order: datum point,
        ' CablePort1, CablePort2, and last the weight and CG call with the occurrence.
        Try

            'Get a reference to an equipment 
            _equipment = DirectCast(Occurrence, Equipment)

            ' Each output follows one pattern. An output the user has deleted is left alone. A
            ' missing output is created, and creating it also evaluates it. An existing output is
            ' recomputed only when IsBehaviorControlledByUser is False, so an output under user
            ' control keeps its current state.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' Independent deletion is allowed exactly when the user controls the output's
                ' behavior, checked after any creation or re-evaluation.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If


            ' The same create-or-refresh pattern for the port with index 1.
            If Not CablePort1.HasBeenDeletedByUser Then

                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            ' The same pattern for the port with index 2, which sits at the other end of the
            ' conduit cylinder.
            If Not CablePort2.HasBeenDeletedByUser Then

                If CablePort2.Output Is Nothing Then
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    EvaluateCablePort2(CablePort2.Output)
                End If
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If
            'Logic to define Weight CoG output
            EvaluateWeightCG(Occurrence)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Builds port number 1 on the equipment with the equipment part's PartNumber, then places it
    ''' at once through EvaluateCablePort1, so a new port is returned only after its location and
    ''' normal are set.
    ''' </summary>
    Private Function CreateCablePort1() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort1.Output
        Dim portObject As BusinessObject

        portObject = port
        EvaluateCablePort1(portObject)
        Return portObject
    End Function
    ''' <summary>
    ''' Sets hidden-face placement, then derives the location and normal from the equipment matrix
    ''' times a local matrix from GetTransformationMatrix, so the port follows the equipment's
    ''' position and orientation.
    ''' </summary>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = PortPlacementType.Hidden_Face
        Dim connectionTranslation1(0 To 2) As Double
        Dim connectionRotation1(0 To 2) As Double

        ' The local offset (-F, 0, 0.4625E) repeats the conduit cylinder's placement; with the
        ' defaults it is (-0.127, 0, 0.345846).
        connectionTranslation1(0) = -DimF.Value                         'primary direction
        connectionTranslation1(1) = 0                      'secondary direction 
        connectionTranslation1(2) = ((DimE.Value * 0.925) / 2)                   'tertiary direction

        ' The rotation (0, PI/2, 0) gives a local matrix whose X axis is (0, 0, -1), so before the
        ' equipment matrix is applied the port normal points along -Z.
        connectionRotation1(0) = 0.0
        connectionRotation1(1) = PI / 2
        connectionRotation1(2) = 0.0

        Dim translate1 As New Vector(connectionTranslation1(0), connectionTranslation1(1), connectionTranslation1(2))
        Dim rotation1 As New Vector(connectionRotation1(0), connectionRotation1(1), connectionRotation1(2))
        Dim connectionMatrix As Matrix4X4
        ' The equipment matrix on the left carries the local placement into the equipment's frame
        ' in the model. Origin gives the port location and XAxis its normal. With an identity
        ' equipment matrix and the defaults, CablePort1 is at (-0.127, 0, 0.345846) with normal
        ' (0, 0, -1).
        connectionMatrix = _equipment.Matrix * DirectCast(GetTransformationMatrix(translate1, rotation1), Matrix4X4)
        DirectCast(port, DistributionPort).Location = connectionMatrix.Origin
        DirectCast(port, DistributionPort).NormalVector = connectionMatrix.XAxis

    End Sub
    ''' <summary>
    ''' Mirrors CreateCablePort1 with port index 2, the CablePort2 output and EvaluateCablePort2.
    ''' </summary>
    Private Function CreateCablePort2() As BusinessObject
        Dim port As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        port.PortConstraint.ReferenceGeometry = CablePort2.Output
        Dim portObject As BusinessObject

        portObject = port
        EvaluateCablePort2(portObject)
        Return portObject
    End Function
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)
        Dim port As CablePort = DirectCast(businessObject, CablePort)

        port.PortConstraint.PortPlacementType = PortPlacementType.Hidden_Face
        Dim connectionTranslation2(0 To 2) As Double
        Dim connectionRotation2(0 To 2) As Double

        connectionTranslation2(0) = -DimF.Value                         'primary direction
        connectionTranslation2(1) = 0                      'secondary direction 
        ' Only the Z offset differs from port 1: -E/2, which is -0.373888 with the default E, the
        ' other end of the conduit cylinder's 0.9625E length.
        connectionTranslation2(2) = -(DimE.Value / 2)          'tertiary direction

        connectionRotation2(0) = 0.0
        connectionRotation2(1) = PI / 2
        connectionRotation2(2) = 0.0

        Dim translate2 As New Vector(connectionTranslation2(0), connectionTranslation2(1), connectionTranslation2(2))
        Dim rotation2 As New Vector(connectionRotation2(0), connectionRotation2(1), connectionRotation2(2))
        Dim connectionMatrix As Matrix4X4
        ' The rotation is the same as port 1's, so both ports share the local normal (0, 0, -1)
        ' relative to the equipment.
        connectionMatrix = _equipment.Matrix * DirectCast(GetTransformationMatrix(translate2, rotation2), Matrix4X4)
        DirectCast(port, DistributionPort).Location = connectionMatrix.Origin
        DirectCast(port, DistributionPort).NormalVector = connectionMatrix.XAxis

    End Sub

    ''' <summary>
    ''' Creates the datum shape in the ReferenceGeometry aspect at the origin with no axis
    ''' direction, then runs EvaluateDatumPoint1, so creation and refresh share one positioning
    ''' path.
    ''' </summary>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim pos As New Position(0, 0, 0)
        Dim bo As BusinessObject = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, Ingr.SP3D.Equipment.Middle.Services.AxisDirection.NotDefined, pos, False)
        EvaluateDatumPoint1(bo)
        Return bo
    End Function
    Private Sub EvaluateDatumPoint1(ByVal businessObject As BusinessObject)

        ' Each evaluation pins the shape again at (0, 0, 0) relative to its parent, so the datum
        ' point stays on the equipment origin.
        Dim shape As GenericShape = DirectCast(businessObject, GenericShape)
        'set datum point relative to origin of this equipment 
        Dim pos As New Position(0, 0, 0)
        SetChildPositonRelativeToParent(shape, pos)

    End Sub

    ''' <summary>
    ''' A thin wrapper over Math.Atan; the result is in radians, between -PI/2 and PI/2.
    ''' </summary>
    Private Function ArcTan(d As Double) As Double
        Return System.Math.Atan(d)
    End Function

    'Evaluate Weight CG
    Public Sub EvaluateWeightCG(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements Ingr.SP3D.Common.Middle.Services.ICustomWeightCG.EvaluateWeightCG
    End Sub

    ''' <summary>
    ''' A flat record of a catalog pipe port definition. The constructor copies the definition's
    ''' values into public fields, most of them one to one.
    ''' </summary>
    Private Class PipingPort
        Public Sub New(pipePortDef As Ingr.SP3D.ReferenceData.Middle.PipePortDef)

            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth take their values from the definition only when
            ' TerminationClass is 5; for any other class both are set to zero. The underlying
            ' FlangeProjectionOrSocketOffset and SeatingOrGrooveOrSocketDepth are copied in every
            ' case.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            ' FlowDirection is the only value converted explicitly with CLng before it is stored
            ' as Long.
            Me.FlowDirection = CLng(pipePortDef.FlowDirection)
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' The nominal diameter is split into its size, NPD, and its units, NPDUnitType.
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
        ''' <summary>
        ''' FlangeProjection and SeatingDepth hold values that depend on the termination class, as
        ''' set in the constructor; the other fields mirror a definition property of the same name,
        ''' and ID comes from Id.
        ''' </summary>
        Public FlangeProjection As Double
        Public EndPractice, EndPreparation, EndStandard, FlowDirection, PipingPointBasis As Long
        Public PortIndex, PressureRating, RatingPractice, SchedulePractice, ScheduleThickness As Long
        Public TerminationClass, TerminationSubClass As Long
        Public FlangeOrHubOutsideDiameter, FlangeOrHubThickness, FlangeOrMechanicalGrooveWidth As Double
        Public FlangeProjectionOrSocketOffset, LinerThicknessAtFaceOfFlange, LinerThicknessAtInsideDiameter As Double
        Public NPD, PipingInsideDiameter, PipingOutsideDiameter, RaisedFaceOrSocketDiameter, SeatingDepth As Double
        Public SeatingOrGrooveOrSocketDepth, WallThicknessOrGrooveSetback As Double
        Public ReinforcedWallThickness As Double
        Public NPDUnitType As String
        Public ID As String
    End Class

End Class
