' Defines a parametric equipment symbol whose ConstructOutputs builds the Physical aspect from ten
' dimension inputs in metres: a rectangular enclosure with a cover, two bolt-hole cylinders, two
' mounting plates, a cylindrical hub, four hexagonal prisms, a tapered lever, two extruded plates
' and a small cylinder. Each part is drawn as a closed profile or a cylinder in a local frame and
' then moved by a matrix from GetTransformationMatrix, which turns a translation plus three Euler
' angles into a 4×4 placement. Several parts are added only when the dimension that sizes them is
' positive, so the set of named outputs depends on the inputs. EvaluateAssembly separately creates
' or refreshes a datum point at the parent's origin and a cable port placed at the hub; both port
' methods read the _equipment field, which it sets first.
Option Strict Off
Option Explicit On

Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.Equipment.Middle
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle

''' <summary>
''' Inputs are bound by the index in each attribute, 1 to 11. Each default is in metres and equals
''' the millimetre figure in its summary divided by 1000, e.g. 0.129286 for 129.286 mm.
''' </summary>
<CacheOption(CacheOptionType.PartnumberSpecificEquals), VariableOutputs(), SymbolVersion("1.0.0.0")>
Public Class EDSXSS_DE_SG : Inherits EquipmentAssemblyDefinition : Implements ICustomWeightCG

#Region "Inputs"

    '''<summary>
    ''' Catalog part input.
    '''</summary>
    <InputCatalogPart(1)>
    Public InputCatalogPart As InputCatalogPart

    '''<summary>
    ''' Dimension B, Default value: 129.286 mm
    '''</summary>
    <InputDouble(2, "DimB", "B", 0.129286)>
    Public DimB As InputDouble

    '''<summary>
    ''' Dimension BHDia, Default value: 8.636 mm
    '''</summary>
    <InputDouble(3, "DimBHDia", "Bolt Hole Diameter", 0.008636)>
    Public DimBHDia As InputDouble

    '''<summary>
    ''' Dimension BHGap1, Default value: 66.802 mm
    '''</summary>
    <InputDouble(4, "DimBHGap1", "Bolt Hole Gap 1", 0.066802)>
    Public DimBHGap1 As InputDouble

    '''<summary>
    ''' Dimension BHGap2, Default value: 149.352 mm
    '''</summary>
    <InputDouble(5, "DimBHGap2", "Bolt Hole Gap 2", 0.149352)>
    Public DimBHGap2 As InputDouble

    '''<summary>
    ''' Dimension C, Default value: 88.9 mm
    '''</summary>
    <InputDouble(6, "DimC", "C", 0.0889)>
    Public DimC As InputDouble

    '''<summary>
    ''' Dimension D, Default value: 133.35 mm
    '''</summary>
    <InputDouble(7, "DimD", "D", 0.13335)>
    Public DimD As InputDouble

    '''<summary>
    ''' Dimension E, Default value: 20.574 mm
    '''</summary>
    <InputDouble(8, "DimE", "E", 0.020574)>
    Public DimE As InputDouble

    '''<summary>
    ''' Dimension F, Default value: 19.050 mm
    '''</summary>
    <InputDouble(9, "DimF", "F", 0.01905)>
    Public DimF As InputDouble

    '''<summary>
    ''' Dimension G, Default value: 77.724 mm
    '''</summary>
    <InputDouble(10, "DimG", "G", 0.077724)>
    Public DimG As InputDouble

    '''<summary>
    ''' Dimension H, Default value: 11.938 mm
    '''</summary>
    <InputDouble(11, "DimH", "H", 0.011938)>
    Public DimH As InputDouble


#End Region

#Region "Outputs"
    '''<summary>
    ''' Datum Point Output
    '''</summary>
    <AssemblyOutput(1, "DatumPoint1"),
    CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.AlwaysApplied)>
    Public DatumPoint1 As AssemblyOutput

    '''<summary>
    ''' Cable connection port.
    '''</summary>
    <AssemblyOutput(2, "CablePort1"),
     CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.IfNotAlreadyApplied)>
    Public CablePort1 As AssemblyOutput
#End Region

#Region "Aspects"
    '''<summary>
    ''' Simple Physical Aspect.
    '''</summary>
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)>
    Public SimplePhysical As AspectDefinition
#End Region

    ''' <summary>
    ''' No return type is declared, so under Option Strict Off the function returns Object. Callers
    ''' assign it straight to a Matrix4X4 or convert it with CType. The angles are turned into a
    ''' unit quaternion, and the quaternion is then expanded into the rotation part of the matrix.
    ''' </summary>
    Private Function GetTransformationMatrix(ByVal translation As Vector, _
                                             ByVal eulerAngles As Vector)

        ' Each angle is halved, as the quaternion needs. X pairs with s1/c1, Y with s2/c2 and Z
        ' with s3/c3.
        Dim s2 As Double = System.Math.Sin(eulerAngles.Y / 2)
        Dim c2 As Double = System.Math.Cos(eulerAngles.Y / 2)

        Dim s3 As Double = System.Math.Sin(eulerAngles.Z / 2)
        Dim c3 As Double = System.Math.Cos(eulerAngles.Z / 2)

        Dim s1 As Double = System.Math.Sin(eulerAngles.X / 2)
        Dim c1 As Double = System.Math.Cos(eulerAngles.X / 2)

        Dim c2c3 As Double = c2 * c3
        Dim s2s3 As Double = s2 * s3

        ' These are the quaternion components in X-then-Y-then-Z rotation order. Example for
        ' angles (0, 0, π): s1 = s2 = 0, c1 = c2 = 1, s3 = 1 and c3 ≈ 0, so x = y = 0, z = 1 and w
        ' ≈ 0.
        Dim x As Double = s1 * c2c3 - c1 * s2s3
        Dim y As Double = c1 * s2 * c3 + s1 * c2 * s3
        Dim z As Double = c1 * c2 * s3 - s1 * s2 * c3
        Dim w As Double = c1 * c2c3 + s1 * s2s3

        Dim rotationMatrix As New Matrix4X4()

        ' Entries 0–2 give where the local X axis ends up, 4–6 local Y and 8–10 local Z. For (0,
        ' 0, π) this yields entry 0 = −1, entry 5 = −1 and entry 10 = 1: a half-turn about Z that
        ' negates X and Y and keeps Z.
        rotationMatrix.SetIndexValue(0, w * w + x * x - y * y - z * z)
        rotationMatrix.SetIndexValue(1, 2 * x * y + 2 * w * z)
        rotationMatrix.SetIndexValue(2, 2 * x * z - 2 * w * y)
        rotationMatrix.SetIndexValue(3, 0)

        rotationMatrix.SetIndexValue(4, 2 * x * y - 2 * w * z)
        rotationMatrix.SetIndexValue(5, w * w - x * x + y * y - z * z)
        rotationMatrix.SetIndexValue(6, 2 * y * z + 2 * w * x)
        rotationMatrix.SetIndexValue(7, 0)

        rotationMatrix.SetIndexValue(8, 2 * x * z + 2 * w * y)
        rotationMatrix.SetIndexValue(9, 2 * y * z - 2 * w * x)
        rotationMatrix.SetIndexValue(10, w * w - x * x - y * y + z * z)
        rotationMatrix.SetIndexValue(11, 0)

        ' The translation goes in entries 12–14 and entry 15 is 1. The result is a rigid placement
        ' with no scaling.
        rotationMatrix.SetIndexValue(12, translation.X)
        rotationMatrix.SetIndexValue(13, translation.Y)
        rotationMatrix.SetIndexValue(14, translation.Z)
        rotationMatrix.SetIndexValue(15, 1)

        Return rotationMatrix
    End Function

    ''' <summary>
    ''' Every part repeats one pattern: set a translation and rotation, build the local matrix, draw
    ''' the shape, transform it, then store it under a fixed name in SimplePhysical.Outputs. A part
    ''' whose guard is false writes no output under its name.
    ''' </summary>
    Protected Overrides Sub ConstructOutputs()
        Try

            ' A single helper serves every cylinder below, so its active matrix is reset before
            ' each one.
            Dim geomHelper As New SymbolGeometryHelper

            Dim localTransform As Matrix4X4 = New Matrix4X4()
            Dim returnMatrix As New Matrix4X4()
            Dim translation As New Vector(0, 0, 0)
            Dim rotation As New Vector(0, 0, 0)

            ' With zero angles every sine is 0 and every cosine 1, so x = y = z = 0 and w = 1, and
            ' returnMatrix is the identity.
            returnMatrix = GetTransformationMatrix(translation, rotation)

            '********************************
            'MAIN BODY CYLINDAR
            '********************************
            If DimH.Value > 0 Then
                ' The bolt hole is centred at (0, BHGap1/2, BHGap2/2). With defaults that is (0,
                ' 0.033401, 0.074676), with radius 0.004318 and length H = 0.011938.
                translation = New Vector(0, DimBHGap1.Value / 2, DimBHGap2.Value / 2)
                rotation = New Vector(0, 0, System.Math.PI)


                localTransform = GetTransformationMatrix(translation, rotation)
                ' Because returnMatrix is the identity, this product leaves localTransform
                ' unchanged. A non-identity returnMatrix would move every part together, since
                ' each block applies it.
                localTransform = returnMatrix * localTransform

                ' Resetting the shared helper keeps any placement left from an earlier part out of
                ' this cylinder. Its position then comes only from the Transform call that
                ' follows.
                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BoltHole1 = geomHelper.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)

                BoltHole1.Transform(localTransform)
                SimplePhysical.Outputs("BoltHole1") = BoltHole1

            End If

            If DimH.Value > 0 Then
                ' The second hole sits at the diagonally opposite offsets (0, −BHGap1/2,
                ' −BHGap2/2), mirroring the first through the origin.
                translation = New Vector(0, -DimBHGap1.Value / 2, -DimBHGap2.Value / 2)
                rotation = New Vector(0, 0, System.Math.PI)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BoltHole2 = geomHelper.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)

                BoltHole2.Transform(localTransform)
                SimplePhysical.Outputs("BoltHole2") = BoltHole2

            End If

            ' G is the enclosure's extrusion length, so the guard skips a zero-length solid.
            If DimG.Value > 0 Then
                translation = New Vector(0, 0, 0)
                rotation = New Vector(0, 0, System.Math.PI)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BodyPoints As New Collection(Of Position)

                ' This is a closed rectangle in the local YZ plane, C wide across Y and B tall
                ' across Z; the first point is repeated to close it. With defaults that is 0.0889
                ' by 0.129286.
                BodyPoints.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                BodyPoints.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
                BodyPoints.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
                BodyPoints.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
                BodyPoints.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                ' The rectangle is extruded by G along local +X, and the half-turn about Z sends
                ' it to −X. The box therefore spans x from 0 to −G (−0.077724 by default). The Y
                ' flip does not move it, because the profile is symmetric.
                Dim Enclosure As Projection3d = New Projection3d(New LineString3d(BodyPoints), New Vector(1, 0, 0), DimG.Value, True)
                Enclosure.Transform(localTransform)
                SimplePhysical.Outputs("Enclosure1") = Enclosure

            End If

            ' This block has no guard, so the cover is always built even when G is 0.
            If True Then
                translation = New Vector(-DimG.Value, 0, 0)
                rotation = New Vector(0, 0, System.Math.PI)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BodyPoints As New Collection(Of Position)

                BodyPoints.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                BodyPoints.Add(New Position(0, DimC.Value / 2, -DimB.Value / 2, False))
                BodyPoints.Add(New Position(0, DimC.Value / 2, DimB.Value / 2, False))
                BodyPoints.Add(New Position(0, -DimC.Value / 2, DimB.Value / 2, False))
                BodyPoints.Add(New Position(0, -DimC.Value / 2, -DimB.Value / 2, False))
                ' The cover reuses the enclosure profile at a fixed 0.01 thickness. Shifted to −G
                ' and flipped, it spans x from −G to −G−0.01, directly beyond the enclosure's far
                ' face.
                Dim EnclosureCover As Projection3d = New Projection3d(New LineString3d(BodyPoints), New Vector(1, 0, 0), 0.01, True)
                EnclosureCover.Transform(localTransform)
                SimplePhysical.Outputs("EnclosureCover1") = EnclosureCover

            End If

            '********************************
            'MAIN BODY
            '********************************

            If True Then
                translation = New Vector(-DimD.Value, -DimC.Value * 0.4, 0)
                ' A quarter-turn about Z sends local X to global +Y and local Y to global −X
                ' (quaternion z = w = √2/2).
                rotation = New Vector(0, 0, System.Math.PI / 2)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim TopPoints As New Collection(Of Position)

                TopPoints.Add(New Position(0, 0, -DimB.Value * 0.1))
                ' After the quarter-turn, the local −(D−G−0.03) becomes global +X, so the
                ' trapezoid runs from x = −D to x = −(G+0.03). With defaults that is −0.13335 to
                ' −0.107724. The narrow end (±0.1·B) lies at −D and the wide end (±0.25·B) at
                ' −(G+0.03).
                TopPoints.Add(New Position(0, -(DimD.Value - (DimG.Value + 0.03)), -DimB.Value * 0.25))
                TopPoints.Add(New Position(0, -(DimD.Value - (DimG.Value + 0.03)), DimB.Value * 0.25))
                TopPoints.Add(New Position(0, 0, DimB.Value * 0.1))
                TopPoints.Add(New Position(0, 0, -DimB.Value * 0.1))
                ' The 0.005 extrusion along local X becomes a 0.005-thick slab along +Y, starting
                ' at y = −0.4·C (−0.03556 by default).
                Dim ExtrudedSolid As Projection3d = New Projection3d(New LineString3d(TopPoints), New Vector(1, 0, 0), 0.005, True)
                ExtrudedSolid.Transform(localTransform)
                SimplePhysical.Outputs("ExtrudedSolid1") = ExtrudedSolid


            End If

            ' Multiplying by 0.8 does not change the sign, so this is the same test as C > 0. The
            ' product is the extrusion length below.
            If DimC.Value * 0.8 > 0 Then
                translation = New Vector(-DimG.Value - 0.01, -DimC.Value * 0.4, 0)
                rotation = New Vector(0, 0, System.Math.PI / 2)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim TopPoints As New Collection(Of Position)

                TopPoints.Add(New Position(0, 0, -DimB.Value * 0.35))
                ' The 0.02 step in local Y maps to −X, so this profile spans x from −(G+0.01) to
                ' −(G+0.03). It meets the cover's outer face on one side and the wide end of
                ' ExtrudedSolid1 on the other.
                TopPoints.Add(New Position(0, 0.02, -DimB.Value * 0.25))
                TopPoints.Add(New Position(0, 0.02, DimB.Value * 0.25))
                TopPoints.Add(New Position(0, 0, DimB.Value * 0.35))
                TopPoints.Add(New Position(0, 0, -DimB.Value * 0.35))
                ' It is extruded 0.8·C along +Y starting at −0.4·C, so it is centred across Y at
                ' ±0.4·C (±0.03556 by default).
                Dim ExtrudedSolid As Projection3d = New Projection3d(New LineString3d(TopPoints), New Vector(1, 0, 0), DimC.Value * 0.8, True)
                ExtrudedSolid.Transform(localTransform)
                SimplePhysical.Outputs("ExtrudedSolid2") = ExtrudedSolid


            End If

            If True Then
                translation = New Vector(-DimD.Value * 0.95, -DimC.Value * 0.4, 0)
                rotation = New Vector(0, 0, System.Math.PI / 2)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                ' This cylinder has a fixed radius of 0.004 and length of 0.005, independent of
                ' the inputs. It sits at x = −0.95·D (−0.1266825 by default), inside the x range
                ' of ExtrudedSolid1 and on its y = −0.4·C plane.
                Dim Hole1 = geomHelper.CreateCylinder(OccurrenceConnection, 0.004, 0.005)

                Hole1.Transform(localTransform)
                SimplePhysical.Outputs("Hole1") = Hole1

            End If

            '********************************
            'HUB
            '********************************
            If DimE.Value > 0 Then
                ' The hub is centred at (−F, 0, B/2+E), which is (−0.01905, 0, 0.085217) with
                ' defaults. EvaluateCablePort1 uses the same point as the port location.
                translation = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
                ' A quarter-turn about Y gives quaternion y = w = √2/2, which sends local X to −Z
                ' and local Z to +X.
                rotation = New Vector(0, System.Math.PI / 2, 0)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                ' F·2/2 is just F, so the hub radius equals F and its length is E.
                Dim Hub1 = geomHelper.CreateCylinder(OccurrenceConnection, DimF.Value * 2 / 2, DimE.Value)

                Hub1.Transform(localTransform)
                SimplePhysical.Outputs("Hub1") = Hub1

            End If


            '********************************
            'BASE
            '********************************
            If DimH.Value > 0 Then
                ' The centre z = (E+B)/2 with a profile height of E places the plate between z =
                ' B/2 and z = B/2+E (0.064643 to 0.085217 by default). It starts flush with the
                ' enclosure face. Across Y it spans 0 to C/2.
                translation = New Vector(0, DimC.Value / 4, (DimE.Value + DimB.Value) / 2)
                rotation = New Vector(0, 0, System.Math.PI)

                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform


                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BodyPoints As New Collection(Of Position)

                BodyPoints.Add(New Position(0, -(DimC.Value / 2) / 2, -DimE.Value / 2, False))
                BodyPoints.Add(New Position(0, DimC.Value / 2 / 2, -DimE.Value / 2, False))
                BodyPoints.Add(New Position(0, DimC.Value / 2 / 2, DimE.Value / 2, False))
                BodyPoints.Add(New Position(0, -(DimC.Value / 2) / 2, DimE.Value / 2, False))
                BodyPoints.Add(New Position(0, -(DimC.Value / 2) / 2, -DimE.Value / 2, False))

                ' The plate thickness is H along local +X, which the half-turn turns toward −X, so
                ' it spans x from 0 to −H.
                Dim MountPlate1 As Projection3d = New Projection3d(New LineString3d(BodyPoints), New Vector(1, 0, 0), DimH.Value, True)
                MountPlate1.Transform(localTransform)
                SimplePhysical.Outputs("MountPlate1") = MountPlate1
            End If

            If DimH.Value > 0 Then
                ' The second plate is a quarter of C wide and spans y from −C/2 to −C/4 and z from
                ' −B/2−E to −B/2. It mirrors the first plate across the enclosure.
                translation = New Vector(0, -DimC.Value / 2 + DimC.Value / 8, -DimB.Value / 2 - DimE.Value / 2)
                rotation = New Vector(0, 0, System.Math.PI)

                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform


                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BodyPoints As New Collection(Of Position)

                BodyPoints.Add(New Position(0, -(DimC.Value / 4) / 2, -DimE.Value / 2, False))
                BodyPoints.Add(New Position(0, DimC.Value / 4 / 2, -DimE.Value / 2, False))
                BodyPoints.Add(New Position(0, DimC.Value / 4 / 2, DimE.Value / 2, False))
                BodyPoints.Add(New Position(0, -(DimC.Value / 4) / 2, DimE.Value / 2, False))
                BodyPoints.Add(New Position(0, -(DimC.Value / 4) / 2, -DimE.Value / 2, False))

                Dim MountPlate2 As Projection3d = New Projection3d(New LineString3d(BodyPoints), New Vector(1, 0, 0), DimH.Value, True)
                MountPlate2.Transform(localTransform)
                SimplePhysical.Outputs("MountPlate2") = MountPlate2

            End If

            ''BUTTON

            If True Then
                ' The nut is placed at x = −(G+0.01), the cover's outer face, at the corner
                ' (+0.4·C, +0.42·B), which is (0.03556, 0.0543) with defaults. The other three
                ' nuts take the remaining sign combinations.
                translation = New Vector(-(DimG.Value + 0.01), DimC.Value * 0.4, DimB.Value * 0.42)
                rotation = New Vector(0, 0, System.Math.PI)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BodyPoints As New Collection(Of Position)

                ' This is a regular hexagon of circumradius 0.006: sin(π/3)·0.006 ≈ 0.005196
                ' together with 0.003 gives a distance of √(0.000027+0.000009) = 0.006. The first
                ' vertex is repeated to close it.
                BodyPoints.Add(New Position(0, 0, -0.006))
                BodyPoints.Add(New Position(0, -System.Math.Sin(System.Math.PI / 3) * 0.006, -0.003))
                BodyPoints.Add(New Position(0, -System.Math.Sin(System.Math.PI / 3) * 0.006, 0.003))
                BodyPoints.Add(New Position(0, 0, 0.006))
                BodyPoints.Add(New Position(0, +System.Math.Sin(System.Math.PI / 3) * 0.006, 0.003))
                BodyPoints.Add(New Position(0, +System.Math.Sin(System.Math.PI / 3) * 0.006, -0.003))
                BodyPoints.Add(New Position(0, 0, -0.006))
                ' The 0.005 extrusion goes toward −X after the half-turn, so the nut spans x from
                ' −(G+0.01) to −(G+0.015), standing out from the cover.
                Dim Nut1 As Projection3d = New Projection3d(New LineString3d(BodyPoints), New Vector(1, 0, 0), 0.005, True)
                Nut1.Transform(localTransform)
                SimplePhysical.Outputs("Nut1") = Nut1

            End If

            If True Then
                ' This is the corner at (−0.4·C, +0.42·B).
                translation = New Vector(-(DimG.Value + 0.01), -DimC.Value * 0.4, DimB.Value * 0.42)
                rotation = New Vector(0, 0, System.Math.PI)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BodyPoints As New Collection(Of Position)

                BodyPoints.Add(New Position(0, 0, -0.006))
                BodyPoints.Add(New Position(0, -System.Math.Sin(System.Math.PI / 3) * 0.006, -0.003))
                BodyPoints.Add(New Position(0, -System.Math.Sin(System.Math.PI / 3) * 0.006, 0.003))
                BodyPoints.Add(New Position(0, 0, 0.006))
                BodyPoints.Add(New Position(0, +System.Math.Sin(System.Math.PI / 3) * 0.006, 0.003))
                BodyPoints.Add(New Position(0, +System.Math.Sin(System.Math.PI / 3) * 0.006, -0.003))
                BodyPoints.Add(New Position(0, 0, -0.006))
                Dim Nut2 As Projection3d = New Projection3d(New LineString3d(BodyPoints), New Vector(1, 0, 0), 0.005, True)
                Nut2.Transform(localTransform)
                SimplePhysical.Outputs("Nut2") = Nut2

            End If

            If True Then
                ' This is the corner at (+0.4·C, −0.42·B).
                translation = New Vector(-(DimG.Value + 0.01), DimC.Value * 0.4, -DimB.Value * 0.42)
                rotation = New Vector(0, 0, System.Math.PI)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BodyPoints As New Collection(Of Position)

                BodyPoints.Add(New Position(0, 0, -0.006))
                BodyPoints.Add(New Position(0, -System.Math.Sin(System.Math.PI / 3) * 0.006, -0.003))
                BodyPoints.Add(New Position(0, -System.Math.Sin(System.Math.PI / 3) * 0.006, 0.003))
                BodyPoints.Add(New Position(0, 0, 0.006))
                BodyPoints.Add(New Position(0, +System.Math.Sin(System.Math.PI / 3) * 0.006, 0.003))
                BodyPoints.Add(New Position(0, +System.Math.Sin(System.Math.PI / 3) * 0.006, -0.003))
                BodyPoints.Add(New Position(0, 0, -0.006))
                Dim Nut3 As Projection3d = New Projection3d(New LineString3d(BodyPoints), New Vector(1, 0, 0), 0.005, True)
                Nut3.Transform(localTransform)
                SimplePhysical.Outputs("Nut3") = Nut3

            End If

            If True Then
                ' This is the corner at (−0.4·C, −0.42·B).
                translation = New Vector(-(DimG.Value + 0.01), -DimC.Value * 0.4, -DimB.Value * 0.42)
                rotation = New Vector(0, 0, System.Math.PI)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BodyPoints As New Collection(Of Position)

                BodyPoints.Add(New Position(0, 0, -0.006))
                BodyPoints.Add(New Position(0, -System.Math.Sin(System.Math.PI / 3) * 0.006, -0.003))
                BodyPoints.Add(New Position(0, -System.Math.Sin(System.Math.PI / 3) * 0.006, 0.003))
                BodyPoints.Add(New Position(0, 0, 0.006))
                BodyPoints.Add(New Position(0, +System.Math.Sin(System.Math.PI / 3) * 0.006, 0.003))
                BodyPoints.Add(New Position(0, +System.Math.Sin(System.Math.PI / 3) * 0.006, -0.003))
                BodyPoints.Add(New Position(0, 0, -0.006))
                Dim Nut4 As Projection3d = New Projection3d(New LineString3d(BodyPoints), New Vector(1, 0, 0), 0.005, True)
                Nut4.Transform(localTransform)
                SimplePhysical.Outputs("Nut4") = Nut4

            End If


            ' The difference is the lever's extrusion length, so the lever is built only when it
            ' would be positive. With defaults it is 0.13335 − 0.107724 = 0.025626.
            If DimD.Value - (DimG.Value + 0.03) > 0 Then
                'SWITCH LEVER
                translation = New Vector(-(DimG.Value + 0.03), DimC.Value * 0.4, 0)
                ' The tilt about X is atan(0.125·B / (0.45·C)). With defaults that is
                ' atan(0.01616075 / 0.040005) ≈ atan(0.404) ≈ 0.384 rad. In the quaternion's order
                ' it is applied before the half-turn about Z.
                rotation = New Vector(ArcTan((DimB.Value * 0.125) / (DimC.Value * 0.45)), 0, System.Math.PI)


                localTransform = GetTransformationMatrix(translation, rotation)
                localTransform = returnMatrix * localTransform

                geomHelper.SetActiveMatrix(New Matrix4X4())
                Dim BodyPoints As New Collection(Of Position)

                ' The profile comes to a point at the local origin. It is 0.02 wide at y = 0.005
                ' and narrows to 0.01 at y = 0.7·C, which is 0.06223 with defaults.
                BodyPoints.Add(New Position(0, 0, 0))
                BodyPoints.Add(New Position(0, 0.005, -0.01))
                BodyPoints.Add(New Position(0, DimC.Value * 0.7, -0.005))
                BodyPoints.Add(New Position(0, DimC.Value * 0.7, 0.005))
                BodyPoints.Add(New Position(0, 0.005, 0.01))
                BodyPoints.Add(New Position(0, 0, 0))
                ' The extrusion runs along local X, which the tilt about X leaves in place and the
                ' half-turn sends to −X. The lever therefore spans x from −(G+0.03) to −D, the
                ' same range as ExtrudedSolid1.
                Dim Switch1 As Projection3d = New Projection3d(New LineString3d(BodyPoints), New Vector(1, 0, 0), DimD.Value - (DimG.Value + 0.03), True)
                Switch1.Transform(localTransform)
                SimplePhysical.Outputs("Switch1") = Switch1


            End If

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            returnMatrix = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            returnMatrix = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            returnMatrix = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            returnMatrix = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            returnMatrix = GetTransformationMatrix(translation, rotation)

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            returnMatrix = GetTransformationMatrix(translation, rotation)

        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace. Any failure while building one
            ' part therefore ends the whole construction.
            Throw
        End Try
    End Sub


#Region "Evaluate"

    ''' <summary>
    ''' This field is set at the start of EvaluateAssembly and read by the cable port methods for
    ''' the part number and placement matrix. It must be set before they run.
    ''' </summary>
    Private _equipment As Equipment

    ''' <summary>
    ''' Each output follows the same pattern. It is skipped if the user deleted it, created when it
    ''' does not exist, and otherwise re-evaluated only while the user has not taken control of its
    ''' behaviour.
    ''' </summary>
    Public Overrides Sub EvaluateAssembly()

        Try
            ' This must come first, because CreateCablePort1 and EvaluateCablePort1 dereference
            ' _equipment.
            _equipment = DirectCast(Occurrence, Equipment)

            ' Create/Evaluate DatumPoint1.
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' A new output is placed inside its Create method, so it needs no separate
                ' Evaluate call here.
                If DatumPoint1.Output Is Nothing Then
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If
                ' The output can be deleted on its own exactly when the user controls its
                ' behaviour. This is recomputed on every evaluation.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If

            ' Create/Evaluate CablePort1.
            If Not CablePort1.HasBeenDeletedByUser Then
                If CablePort1.Output Is Nothing Then
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    EvaluateCablePort1(CablePort1.Output)
                End If
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If

            EvaluateWeightCG(Occurrence)

        Catch
            Throw
        End Try

    End Sub

    Private Function CreateCablePort1() As Ingr.SP3D.Common.Middle.BusinessObject
        ' The port is created with port index 1 for the equipment's part number, and the equipment
        ' is its parent.
        Dim returnCablePort1 As New Ingr.SP3D.Equipment.Middle.CablePort(_equipment.Part.PartNumber, 1, _equipment, False)

        returnCablePort1.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim cablePortObject = DirectCast(returnCablePort1, Ingr.SP3D.Common.Middle.BusinessObject)

        ' Creation hands placement to EvaluateCablePort1, so new and refreshed ports get identical
        ' location and normal.
        EvaluateCablePort1(cablePortObject)
        Return cablePortObject

    End Function

    Private Sub EvaluateCablePort1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim returnCablePort1 As Ingr.SP3D.Equipment.Middle.CablePort = CType(businessObject, Ingr.SP3D.Equipment.Middle.CablePort)

        ' Set port placement properties.
        returnCablePort1.PortConstraint.PortPlacementType = PortPlacementType.EquipmentNotAutomated

        ' Set port location and orientation.
        Dim translation As New Ingr.SP3D.Common.Middle.Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
        ' A quarter-turn of −π/2 about Y gives quaternion y = −√2/2 and w = √2/2, so entries 0–2
        ' become (0, 0, 1): local X maps to +Z. The hub geometry uses +π/2 about Y.
        Dim rotation As New Ingr.SP3D.Common.Middle.Vector(0, -System.Math.PI / 2, 0)
        ' CType converts the Object result of GetTransformationMatrix. Multiplying by the
        ' equipment's own matrix puts the port in the equipment's placement rather than the
        ' symbol's local frame.
        Dim portMatrix = _equipment.Matrix * CType(GetTransformationMatrix(translation, rotation), Matrix4X4)
        ' The origin is the translation (−F, 0, B/2+E) carried through the equipment matrix. The
        ' normal is the image of local X, which is +Z before the equipment matrix is applied.
        returnCablePort1.Location = portMatrix.Origin
        returnCablePort1.NormalVector = portMatrix.XAxis

    End Sub

    ''' <summary>
    ''' The datum shape is created at the local origin in the Operation aspect with no axis
    ''' direction. It is then positioned through EvaluateDatumPoint1, so creation and refresh share
    ''' one placement rule.
    ''' </summary>
    Private Function CreateDatumPoint1() As Ingr.SP3D.Common.Middle.BusinessObject
        Dim position = New Position(0, 0, 0)
        Dim datumShape = CreateDatumShape("DatumPoint1", AspectID.Operation, AxisDirection.NotSet, position, False)
        Dim returnDatumPoint1 = DirectCast(datumShape, Ingr.SP3D.Common.Middle.BusinessObject)

        EvaluateDatumPoint1(returnDatumPoint1)
        Return returnDatumPoint1

    End Function

    Private Sub EvaluateDatumPoint1(ByVal businessObject As Ingr.SP3D.Common.Middle.BusinessObject)
        Dim returnDatumPoint1 As GenericShape = CType(businessObject, GenericShape)

        ' Set location relative to the parent.
        Dim origin = New Position(0, 0, 0)
        ' The datum is reset to the parent's origin on every evaluation, so any other offset does
        ' not survive a re-evaluation.
        SetChildPositonRelativeToParent(returnDatumPoint1, origin)

    End Sub

#End Region

    ''' <summary>
    ''' This wraps Math.Atan, so the result lies strictly between −π/2 and π/2. It is called only
    ''' for the switch lever's tilt.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Dim returnValue As Double

        returnValue = System.Math.Atan(d)

        Return returnValue

    End Function

#Region "ICustomWeightCG Members"

    Public Sub EvaluateWeightCG(businessObject As Ingr.SP3D.Common.Middle.BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

#End Region

    ''' <summary>
    ''' Copies a PipePortDef into plain fields, splitting NPD into its size and units.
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
            EndPractice = pipePortDef.EndPractice
            EndPreparation = pipePortDef.EndPreparation
            EndStandard = pipePortDef.EndStandard

            FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth

            ' These are the same value and it doesn't make since to have both.
            FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth are copied only when TerminationClass is 5, and
            ' for any other class both are 0. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth keep the source values in every case.
            If pipePortDef.TerminationClass = 5 Then
                FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset

                ' These are the same value and it doesn't make since to have both.
                SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                FlangeProjection = 0
                SeatingDepth = 0
            End If

            FlowDirection = pipePortDef.FlowDirection
            ID = pipePortDef.Id

            LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter

            ' NPD is stored as a bare number, and its unit string is kept separately in
            ' NPDUnitType.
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
