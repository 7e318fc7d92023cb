' Builds a parametric 3D equipment symbol: a box with a thin cover, raised bosses, four hexagonal
' nuts, two tilted wedges, two hubs, and two mounting plates with bolt holes, all sized from the
' DimX inputs. ConstructOutputs creates these solids for the Physical aspect. Each solid is made
' around the local origin and then moved by a matrix from GetTransformationMatrix, which turns
' Euler angles and a translation into a 4x4 matrix through a quaternion. EvaluateAssembly runs
' separately. It first stores the occurrence in _equipment, then creates or re-evaluates a datum
' point and two cable ports placed at the same spots as the two hubs. The hub and port positions
' repeat the same formulas, so a change to one must be mirrored in the other.
Imports Ingr.SP3D.Common.Middle
Imports Ingr.SP3D.Common.Middle.Services
Imports Ingr.SP3D.ReferenceData.Middle
Imports System.Collections.ObjectModel
Imports Ingr.SP3D.Equipment.Middle.Services
Imports Ingr.SP3D.Equipment.Middle

''' <summary>
''' EDSXSS_TF_TG Assembly
''' </summary>
<CacheOption(CacheOptionType.Cacheable), VariableOutputs(), SymbolVersion("1.0.0.0")> _
Public Class EDSXSS_TF_TG : Inherits EquipmentAssemblyDefinition : Implements ICustomWeightCG

    'Equipment reference from Occurrence as Equipment
    Private _equipment As Equipment

    'Input Definitions
    '------------------------------------------------------------
    'Physical Aspect Inputs
    <InputCatalogPart(1)> _
    Public InputCatalogPart As InputCatalogPart
    ''' <summary>
    ''' DimB is the Z extent of the box, cover and bosses (corners at ±DimB/2). It also fixes the Z
    ''' of the hubs, plates, nuts and ports. With the defaults, DimB/2 is 0.064643.
    ''' </summary>
    <InputDouble(2, "DimB", "B", 0.129286)> _
    Public DimB As InputDouble
    ''' <summary>
    ''' Half of this is the bolt hole radius. Each mounting plate also ends one DimBHDia beyond its
    ''' hole centre.
    ''' </summary>
    <InputDouble(3, "DimBHDia", "Bolt Hole Diameter", 0.008636)> _
    Public DimBHDia As InputDouble
    ''' <summary>
    ''' Bolt hole centres sit at Y = ±DimBHGap1/2. The mounting plates span Y from 0 out to
    ''' ±(DimBHGap1/2 + DimBHDia), which is 0.042037 with the defaults.
    ''' </summary>
    <InputDouble(4, "DimBHGap1", "Bolt Hole Gap 1", 0.066802)> _
    Public DimBHGap1 As InputDouble
    ''' <summary>
    ''' Bolt hole centres sit at Z = ±DimBHGap2/2. With the defaults, 0.074676 falls inside
    ''' MountPlate1's Z range of 0.064643 to 0.085217.
    ''' </summary>
    <InputDouble(5, "DimBHGap2", "Bolt Hole Gap 2", 0.149352)> _
    Public DimBHGap2 As InputDouble
    ''' <summary>
    ''' Y extent of the box and cover (corners at ±DimC/2). The fractions 0.05, 0.35, 0.4 and 0.45
    ''' of it place the bosses, holes, nuts and wedges. The wedge tilt also divides by 0.45*DimC.
    ''' </summary>
    <InputDouble(6, "DimC", "C", 0.182626)> _
    Public DimC As InputDouble
    ''' <summary>
    ''' Depth toward −X reached by ExtrudedSolid1/2 and the wedges; the holes sit at 0.95*DimD. The
    ''' wedges are built only when DimD exceeds DimG + 0.03.
    ''' </summary>
    <InputDouble(7, "DimD", "D", 0.13335)> _
    Public DimD As InputDouble
    ''' <summary>
    ''' Length of Hub1 and Z height of MountPlate1; Hub1 is skipped when this is zero or less. It
    ''' also reduces the Hub2 length DimThruFeed − (DimB + DimE).
    ''' </summary>
    <InputDouble(8, "DimE", "E", 0.020574)> _
    Public DimE As InputDouble
    ''' <summary>
    ''' Both hubs use this as their radius and sit at X = −DimF. The two cable ports use the same X.
    ''' </summary>
    <InputDouble(9, "DimF", "F", 0.01905)> _
    Public DimF As InputDouble
    ''' <summary>
    ''' Depth of the box along −X. The cover starts at −DimG, and the bosses and nuts start at
    ''' −(DimG + 0.01). Enclosure1 is skipped when DimG ≤ 0, but the cover is still built.
    ''' </summary>
    <InputDouble(10, "DimG", "G", 0.077724)> _
    Public DimG As InputDouble
    ''' <summary>
    ''' Thickness of both mounting plates along −X and length of both bolt hole cylinders. When DimH
    ''' ≤ 0, all four shapes are skipped.
    ''' </summary>
    <InputDouble(11, "DimH", "H", 0.011938)> _
    Public DimH As InputDouble
    ''' <summary>
    ''' Z distance between the two cable ports. Port 1 is at DimB/2 + DimE = 0.085217 and port 2 at
    ''' that minus DimThruFeed = −0.086995 with the defaults. Hub2 and MountPlate2 take the
    ''' remainder DimThruFeed − (DimB + DimE), which is 0.022352 with the defaults.
    ''' </summary>
    <InputDouble(12, "DimThruFeed", "Thru Feed", 0.172212)> _
    Public DimThruFeed As InputDouble

    'Output Definitions
    '------------------------------------------------------------

    <AssemblyOutput(1, "DatumPoint1")> _
    <CustomPropertyManagement("IJUADATUMSHAPE", CustomPropertyStatus.IsBrowsable)> _
    Public DatumPoint1 As AssemblyOutput
    ''' <summary>
    ''' Both cable ports are created and repositioned in EvaluateAssembly, not in ConstructOutputs.
    ''' Their IJNOZZLEORIENTATION property is read-only to the user.
    ''' </summary>
    <AssemblyOutput(2, "CablePort1")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.IsReadOnlyByUser)> _
    Public CablePort1 As AssemblyOutput
    <AssemblyOutput(3, "CablePort2")> _
    <CustomPropertyManagement("IJNOZZLEORIENTATION", CustomPropertyStatus.IsReadOnlyByUser)> _
    Public CablePort2 As AssemblyOutput


    '------------------------------------------------------------
    'Physical Aspect Outputs
    <Aspect("Physical", "Physical Aspect", AspectID.SimplePhysical)> _
    Public SimplePhysical As AspectDefinition

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Takes a translation vector and a rotation vector and returns a homogeneous matrix in the form of an 16 element array
    ''' Translation vector is a Vector defining the translation (if blank, assumed 0,0,0)
    ''' Rotation vector is a vector defining the XYZ axis rotations (if blank, assumed 0,0,0)
    ''' Both vectors are defined relative to the input coordinate system.
    ''' </summary>
    ''' <param name="translation">The translation vector.</param>
    ''' <param name="eulerAngles">The euler angles.</param>
    ''' <returns>Matrix.</returns>
    ''' <remarks>
    ''' This is useful for computing a Matrix to transform both primitive geometry or ports/nozzles
    ''' </remarks>
    Private Function GetTransformationMatrix(ByVal translation As Vector, ByVal eulerAngles As Vector)
        ' The six values are the sine (vSin_h, vSin_b, vSin_e) and cosine (vCos_a, vCos_c, vCos_d)
        ' of half of the Y, Z and X angles. The quaternion terms below are built from these half
        ' angles.
        Dim vSin_h As Double = Math.Sin(eulerAngles.Y / 2)
        Dim vCos_a As Double = Math.Cos(eulerAngles.Y / 2)
        Dim vSin_b As Double = Math.Sin(eulerAngles.Z / 2)
        Dim vCos_c As Double = Math.Cos(eulerAngles.Z / 2)
        Dim vSin_e As Double = Math.Sin(eulerAngles.X / 2)
        Dim vCos_d As Double = Math.Cos(eulerAngles.X / 2)

        'defining product items
        Dim vCos_a_c As Double = vCos_a * vCos_c
        Dim vSin_h_b As Double = vSin_h * vSin_b

        Dim A, B, C, q As Double
        ' A, B and C are the x, y and z parts and q the scalar part of a unit quaternion. It
        ' represents a turn about fixed X by eulerAngles.X, then about Y by .Y, then about Z by
        ' .Z. Example for (0, 0, PI): the Z half-angle is PI/2, so its sine is 1 and its cosine
        ' about 0, which gives A = B = q ≈ 0 and C = 1.
        A = vSin_e * vCos_a_c - vCos_d * vSin_h_b
        B = vCos_d * vSin_h * vCos_c + vSin_e * vCos_a * vSin_b
        C = vCos_d * vCos_a * vSin_b - vSin_e * vSin_h * vCos_c
        q = vCos_d * vCos_a_c + vSin_e * vSin_h_b

        Dim at As New Matrix4X4

        ' Indices 0–2 get the image of the local X axis, 4–6 the Y axis and 8–10 the Z axis, using
        ' the standard quaternion-to-rotation formulas. With A = B = q = 0 and C = 1, index 0 =
        ' −1, index 5 = −1 and index 10 = 1, so X and Y reverse and Z stays.
        at.SetIndexValue(0, q * q + A * A - B * B - C * C)
        at.SetIndexValue(1, 2 * A * B + 2 * q * C)
        at.SetIndexValue(2, 2 * A * C - 2 * q * B)
        ' Indices 3, 7 and 11 are zero and 15 is one, so there is no projection or scale. Indices
        ' 12–14 hold the translation as given, so the local origin lands exactly on it and the
        ' translation itself is not rotated.
        at.SetIndexValue(3, 0)
        at.SetIndexValue(4, 2 * A * B - 2 * q * C)
        at.SetIndexValue(5, q * q - A * A + B * B - C * C)
        at.SetIndexValue(6, 2 * B * C + 2 * q * A)
        at.SetIndexValue(7, 0)
        at.SetIndexValue(8, 2 * A * C + 2 * q * B)
        at.SetIndexValue(9, 2 * B * C - 2 * q * A)
        at.SetIndexValue(10, q * q - A * A - B * B + C * C)
        at.SetIndexValue(11, 0)
        at.SetIndexValue(12, translation.X)
        at.SetIndexValue(13, translation.Y)
        at.SetIndexValue(14, translation.Z)
        at.SetIndexValue(15, 1)

        'return a value!
        Return at

    End Function

    ''' <summary>
    ''' Constructs the outputs
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ConstructOutputs()
        Try

            ' Every shape below follows one pattern: build it at the local origin, compute mat
            ' from its own translation and Euler angles, combine it with matrix_at, move it with
            ' Transform(mat), and store it under a named output of the Physical aspect.
            Dim g3dSys As SymbolGeometryHelper = New SymbolGeometryHelper()
            Dim mat As New Matrix4X4()
            Dim matrix_at As New Matrix4X4()
            Dim translation As Vector
            Dim rotation As Vector
            Dim Position As Position
            Dim geometry3D As Geometry3d
            Dim collectionOfPoints As Collection(Of Position)

            'Translate the symbol geometry to move its origin to match with the equipment origin
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            ' A zero translation and rotation give the identity, so matrix_at * mat equals mat
            ' throughout. Changing these two vectors would shift every Physical shape together but
            ' not the cable ports, which are placed from _equipment.Matrix instead.
            matrix_at = GetTransformationMatrix(translation, rotation)

            'Physical Aspect - Outputs
            '------------------------------------------------------------
            If DimH.Value > 0 Then
                '-------------------------------------
                'Construct zero-length Solids
                '-------------------------------------
                translation = New Vector(0, DimBHGap1.Value / 2, DimBHGap2.Value / 2)
                rotation = New Vector(0, 0, Math.PI)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                ' The radius is half of DimBHDia and the length is DimH, the plate thickness.
                ' BoltHole1 is placed at (0, DimBHGap1/2, DimBHGap2/2), inside MountPlate1.
                geometry3D = g3dSys.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)
                ' The helper makes the cylinder in local space; only Transform(mat) applies the
                ' translation and rotation set above.
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("BoltHole1") = geometry3D
            End If

            If DimH.Value > 0 Then
                '-------------------------------------
                'Construct zero-length Solids
                '-------------------------------------
                translation = New Vector(0, -DimBHGap1.Value / 2, -DimBHGap2.Value / 2)
                rotation = New Vector(0, 0, Math.PI)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                geometry3D = g3dSys.CreateCylinder(OccurrenceConnection, DimBHDia.Value / 2, DimH.Value)
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("BoltHole2") = geometry3D
            End If

            If DimG.Value > 0 Then
                '-------------------------------------
                'Construct zero-length Plates
                '-------------------------------------
                translation = New Vector(0, 0, 0)
                rotation = New Vector(0, 0, Math.PI)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                collectionOfPoints = New Collection(Of Position)

                ' This is a closed rectangle in the local YZ plane, DimC wide in Y and DimB tall
                ' in Z, centred on the origin. The fifth point repeats the first to close the
                ' loop.
                Position = New Position(0, -DimC.Value / 2, -DimB.Value / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, DimC.Value / 2, -DimB.Value / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, DimC.Value / 2, DimB.Value / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, -DimC.Value / 2, DimB.Value / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, -DimC.Value / 2, -DimB.Value / 2, False)
                collectionOfPoints.Add(Position)

                ' The rectangle is swept along local +X by DimG, and the PI turn about Z reverses
                ' X. The box therefore fills X from −DimG to 0; with the defaults it measures
                ' 0.182626 by 0.129286 by 0.077724.
                geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), DimG.Value, True)
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("Enclosure1") = geometry3D
            End If

            Dim ConstCoverNameExist As Boolean = True
            ' The same rectangle, 0.01 thick, starts at X = −DimG and after the reversal fills
            ' −DimG to −(DimG + 0.01). That outer face is where the bosses and nuts below begin.
            ' No guard applies, so the cover is built whatever DimG is.
            translation = New Vector(-DimG.Value, 0, 0)
            rotation = New Vector(0, 0, Math.PI)

            mat = GetTransformationMatrix(translation, rotation)
            mat = matrix_at * mat

            g3dSys.SetActiveMatrix(New Matrix4X4)
            collectionOfPoints = New Collection(Of Position)

            Position = New Position(0, -DimC.Value / 2, -DimB.Value / 2, False)
            collectionOfPoints.Add(Position)
            Position = New Position(0, DimC.Value / 2, -DimB.Value / 2, False)
            collectionOfPoints.Add(Position)
            Position = New Position(0, DimC.Value / 2, DimB.Value / 2, False)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -DimC.Value / 2, DimB.Value / 2, False)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -DimC.Value / 2, -DimB.Value / 2, False)
            collectionOfPoints.Add(Position)

            geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), 0.01, True)
            geometry3D.Transform(mat)
            Me.SimplePhysical.Outputs("EnclosureCover1") = geometry3D

            Dim SwitchBodyPart1Name1Exist As Boolean = True
            ' A turn of PI/2 about Z sends local X to +Y and local Y to −X. The profile therefore
            ' lies in the XZ plane, and the 0.005 sweep runs along +Y from Y = −0.45*DimC.
            translation = New Vector(-DimD.Value, -DimC.Value * 0.45, 0)
            rotation = New Vector(0, 0, Math.PI / 2)

            mat = GetTransformationMatrix(translation, rotation)
            mat = matrix_at * mat

            g3dSys.SetActiveMatrix(New Matrix4X4)
            collectionOfPoints = New Collection(Of Position)

            Position = New Position(0, 0, -DimB.Value * 0.1)
            collectionOfPoints.Add(Position)
            ' Local Y from 0 to −(DimD − (DimG + 0.03)) becomes X from −DimD to −(DimG + 0.03): a
            ' trapezoid 0.2*DimB wide at −DimD, widening to 0.5*DimB. With the defaults X runs
            ' from −0.13335 to −0.107724. No guard applies, so a negative span would run the
            ' trapezoid toward +X instead.
            Position = New Position(0, -(DimD.Value - (DimG.Value + 0.03)), -DimB.Value * 0.25)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -(DimD.Value - (DimG.Value + 0.03)), DimB.Value * 0.25)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, DimB.Value * 0.1)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, -DimB.Value * 0.1)
            collectionOfPoints.Add(Position)

            geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), 0.005, True)
            geometry3D.Transform(mat)
            Me.SimplePhysical.Outputs("ExtrudedSolid1") = geometry3D

            Dim SwitchBodyPart2Name1Exist As Boolean = True
            ' This is the same plate as ExtrudedSolid1, shifted to Y = 0.05*DimC, so the pair lies
            ' 0.5*DimC apart, as do Hole1 and Hole2.
            translation = New Vector(-DimD.Value, DimC.Value * 0.05, 0)
            rotation = New Vector(0, 0, Math.PI / 2)

            mat = GetTransformationMatrix(translation, rotation)
            mat = matrix_at * mat

            g3dSys.SetActiveMatrix(New Matrix4X4)
            collectionOfPoints = New Collection(Of Position)

            Position = New Position(0, 0, -DimB.Value * 0.1)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -(DimD.Value - (DimG.Value + 0.03)), -DimB.Value * 0.25)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -(DimD.Value - (DimG.Value + 0.03)), DimB.Value * 0.25)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, DimB.Value * 0.1)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, -DimB.Value * 0.1)
            collectionOfPoints.Add(Position)

            geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), 0.005, True)
            geometry3D.Transform(mat)
            Me.SimplePhysical.Outputs("ExtrudedSolid2") = geometry3D

            ' DimC * 0.4 is the sweep length below, so this test holds exactly when DimC > 0.
            If DimC.Value * 0.4 > 0 Then
                '-------------------------------------
                'Construct zero-length ExtrudedSolids
                '-------------------------------------
                translation = New Vector(-DimG.Value - 0.01, -DimC.Value * 0.45, 0)
                rotation = New Vector(0, 0, Math.PI / 2)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                collectionOfPoints = New Collection(Of Position)

                ' Local Y from 0 to 0.02 becomes X from −(DimG + 0.01) to −(DimG + 0.03), so the
                ' boss stands 0.02 out from the cover. It narrows from ±0.35*DimB at the cover to
                ' ±0.25*DimB at its top.
                Position = New Position(0, 0, -DimB.Value * 0.35)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0.02, -DimB.Value * 0.25)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0.02, DimB.Value * 0.25)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0, DimB.Value * 0.35)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0, -DimB.Value * 0.35)
                collectionOfPoints.Add(Position)

                geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), DimC.Value * 0.4, True)
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("ExtrudedSolid3") = geometry3D
            End If

            If DimC.Value * 0.4 > 0 Then
                '-------------------------------------
                'Construct zero-length ExtrudedSolids
                '-------------------------------------
                translation = New Vector(-DimG.Value - 0.01, DimC.Value * 0.45, 0)
                ' Adding PI about Y before PI/2 about Z sends local X to −Y and Z to −Z. This boss
                ' therefore sweeps from +0.45*DimC down to +0.05*DimC, mirroring ExtrudedSolid3
                ' about Y = 0. Local Y still maps to −X, and the profile is symmetric in Z.
                rotation = New Vector(0, Math.PI, Math.PI / 2)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                collectionOfPoints = New Collection(Of Position)

                Position = New Position(0, 0, -DimB.Value * 0.35)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0.02, -DimB.Value * 0.25)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0.02, DimB.Value * 0.25)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0, DimB.Value * 0.35)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0, -DimB.Value * 0.35)
                collectionOfPoints.Add(Position)

                geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), DimC.Value * 0.4, True)
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("ExtrudedSolid4") = geometry3D
            End If

            Dim SwitchHole1Name1Exist As Boolean = True
            ' A cylinder of radius 0.004 and length 0.005 at X = −0.95*DimD (−0.1266825 with the
            ' defaults), at the same Y as ExtrudedSolid1.
            translation = New Vector(-DimD.Value * 0.95, -DimC.Value * 0.45, 0)
            rotation = New Vector(0, 0, Math.PI / 2)

            mat = GetTransformationMatrix(translation, rotation)
            mat = matrix_at * mat

            g3dSys.SetActiveMatrix(New Matrix4X4)
            geometry3D = g3dSys.CreateCylinder(OccurrenceConnection, 0.004, 0.005)
            geometry3D.Transform(mat)
            Me.SimplePhysical.Outputs("Hole1") = geometry3D

            Dim SwitchHole2Name1Exist As Boolean = True
            ' Hole2 pairs with ExtrudedSolid2 at Y = 0.05*DimC.
            translation = New Vector(-DimD.Value * 0.95, DimC.Value * 0.05, 0)
            rotation = New Vector(0, 0, Math.PI / 2)

            mat = GetTransformationMatrix(translation, rotation)
            mat = matrix_at * mat

            g3dSys.SetActiveMatrix(New Matrix4X4)
            geometry3D = g3dSys.CreateCylinder(OccurrenceConnection, 0.004, 0.005)
            geometry3D.Transform(mat)
            Me.SimplePhysical.Outputs("Hole2") = geometry3D

            If DimE.Value > 0 Then
                '-------------------------------------
                'Construct zero-length Solids
                '-------------------------------------
                translation = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
                rotation = New Vector(0, Math.PI / 2, 0)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                ' DimF * 2 / 2 equals DimF, so the hub radius is DimF (0.01905 by default) and its
                ' length is DimE.
                geometry3D = g3dSys.CreateCylinder(OccurrenceConnection, DimF.Value * 2 / 2, DimE.Value)
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("Hub1") = geometry3D
            End If

            ' Hub2's length is what DimThruFeed leaves after DimB + DimE. With the defaults that
            ' is 0.172212 − 0.14986 = 0.022352, so Hub2 is built.
            If DimThruFeed.Value - (DimB.Value + DimE.Value) > 0 Then
                '-------------------------------------
                'Construct zero-length Solids
                '-------------------------------------
                translation = New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value - DimThruFeed.Value)
                rotation = New Vector(0, -Math.PI / 2, 0)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                geometry3D = g3dSys.CreateCylinder(OccurrenceConnection, DimF.Value * 2 / 2, DimThruFeed.Value - (DimB.Value + DimE.Value))
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("Hub2") = geometry3D
            End If

            If DimH.Value > 0 Then
                '-------------------------------------
                'Construct zero-length Plates
                '-------------------------------------
                translation = New Vector(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2 + DimBHGap1.Value / 2 + DimBHDia.Value, (DimE.Value + DimB.Value) / 2)
                rotation = New Vector(0, 0, Math.PI)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                collectionOfPoints = New Collection(Of Position)

                Position = New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, DimE.Value / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, DimE.Value / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -DimE.Value / 2, False)
                collectionOfPoints.Add(Position)

                ' The plate is swept DimH along local +X and reversed by the PI turn about Z, so
                ' it runs from X = 0 to −DimH.
                geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), DimH.Value, True)
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("MountPlate1") = geometry3D

            End If

            If DimH.Value > 0 Then
                '-------------------------------------
                'Construct zero-length Plates
                '-------------------------------------
                translation = New Vector(0, -(-(DimBHDia.Value + DimBHGap1.Value / 2) / 2 + DimBHGap1.Value / 2 + DimBHDia.Value), -((DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2) - DimB.Value / 2)
                rotation = New Vector(0, 0, Math.PI)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                collectionOfPoints = New Collection(Of Position)

                ' The rectangle's height is T rather than DimE, so this plate follows Hub2's
                ' length. Its guard tests only DimH.
                Position = New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, -(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, (DimBHDia.Value + DimBHGap1.Value / 2) / 2, (DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, (DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False)
                collectionOfPoints.Add(Position)
                Position = New Position(0, -(DimBHDia.Value + DimBHGap1.Value / 2) / 2, -(DimThruFeed.Value - (DimB.Value + DimE.Value)) / 2, False)
                collectionOfPoints.Add(Position)

                geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), DimH.Value, True)
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("MountPlate2") = geometry3D

            End If

            Dim Nut1Name1Exist As Boolean = True

            ' The nuts sit at the four combinations of Y = ±0.45*DimC and Z = ±0.42*DimB on the
            ' cover's outer face at X = −(DimG + 0.01). This one is at +Y, +Z.
            translation = New Vector(-(DimG.Value + 0.01), DimC.Value * 0.45, DimB.Value * 0.42)
            rotation = New Vector(0, 0, Math.PI)

            mat = GetTransformationMatrix(translation, rotation)
            mat = matrix_at * mat

            g3dSys.SetActiveMatrix(New Matrix4X4)
            collectionOfPoints = New Collection(Of Position)

            ' A regular hexagon of circumradius 0.006, with vertices at Z = ±0.006 on the axis and
            ' at Y = ±sin(PI/3)*0.006 ≈ ±0.005196, Z = ±0.003. Each vertex is 0.006 from the
            ' centre.
            Position = New Position(0, 0, -0.006)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -Math.Sin(Math.PI / 3) * 0.006, -0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -Math.Sin(Math.PI / 3) * 0.006, 0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, 0.006)
            collectionOfPoints.Add(Position)
            Position = New Position(0, Math.Sin(Math.PI / 3) * 0.006, 0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, Math.Sin(Math.PI / 3) * 0.006, -0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, -0.006)
            collectionOfPoints.Add(Position)

            ' The hexagon is swept 0.005 along local +X and reversed by the PI turn about Z, so
            ' the nut runs from −(DimG + 0.01) to −(DimG + 0.015).
            geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), 0.005, True)
            geometry3D.Transform(mat)
            Me.SimplePhysical.Outputs("Nut1") = geometry3D


            Dim Nut1Name2Exist As Boolean = True

            ' Nut2 uses the same hexagon and sweep, at −Y, +Z.
            translation = New Vector(-(DimG.Value + 0.01), -DimC.Value * 0.45, DimB.Value * 0.42)
            rotation = New Vector(0, 0, Math.PI)

            mat = GetTransformationMatrix(translation, rotation)
            mat = matrix_at * mat

            g3dSys.SetActiveMatrix(New Matrix4X4)
            collectionOfPoints = New Collection(Of Position)

            Position = New Position(0, 0, -0.006)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -Math.Sin(Math.PI / 3) * 0.006, -0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -Math.Sin(Math.PI / 3) * 0.006, 0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, 0.006)
            collectionOfPoints.Add(Position)
            Position = New Position(0, Math.Sin(Math.PI / 3) * 0.006, 0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, Math.Sin(Math.PI / 3) * 0.006, -0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, -0.006)
            collectionOfPoints.Add(Position)

            geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), 0.005, True)
            geometry3D.Transform(mat)
            Me.SimplePhysical.Outputs("Nut2") = geometry3D


            Dim Nut1Name3Exist As Boolean = True

            ' Nut3 is at +Y, −Z.
            translation = New Vector(-(DimG.Value + 0.01), DimC.Value * 0.45, -DimB.Value * 0.42)
            rotation = New Vector(0, 0, Math.PI)

            mat = GetTransformationMatrix(translation, rotation)
            mat = matrix_at * mat

            g3dSys.SetActiveMatrix(New Matrix4X4)
            collectionOfPoints = New Collection(Of Position)

            Position = New Position(0, 0, -0.006)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -Math.Sin(Math.PI / 3) * 0.006, -0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -Math.Sin(Math.PI / 3) * 0.006, 0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, 0.006)
            collectionOfPoints.Add(Position)
            Position = New Position(0, Math.Sin(Math.PI / 3) * 0.006, 0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, Math.Sin(Math.PI / 3) * 0.006, -0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, -0.006)
            collectionOfPoints.Add(Position)

            geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), 0.005, True)
            geometry3D.Transform(mat)
            Me.SimplePhysical.Outputs("Nut3") = geometry3D

            Dim Nut1Name4Exist As Boolean = True

            ' Nut4 is at −Y, −Z, completing the four corners.
            translation = New Vector(-(DimG.Value + 0.01), -DimC.Value * 0.45, -DimB.Value * 0.42)
            rotation = New Vector(0, 0, Math.PI)

            mat = GetTransformationMatrix(translation, rotation)
            mat = matrix_at * mat

            g3dSys.SetActiveMatrix(New Matrix4X4)
            collectionOfPoints = New Collection(Of Position)

            Position = New Position(0, 0, -0.006)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -Math.Sin(Math.PI / 3) * 0.006, -0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, -Math.Sin(Math.PI / 3) * 0.006, 0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, 0.006)
            collectionOfPoints.Add(Position)
            Position = New Position(0, Math.Sin(Math.PI / 3) * 0.006, 0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, Math.Sin(Math.PI / 3) * 0.006, -0.003)
            collectionOfPoints.Add(Position)
            Position = New Position(0, 0, -0.006)
            collectionOfPoints.Add(Position)

            geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), 0.005, True)
            geometry3D.Transform(mat)
            Me.SimplePhysical.Outputs("Nut4") = geometry3D

            ' This difference is the sweep length below. DimD must exceed DimG + 0.03, the X where
            ' the bosses end, or neither wedge is built. With the defaults it is 0.13335 −
            ' 0.107724 = 0.025626.
            If DimD.Value - (DimG.Value + 0.03) > 0 Then
                '-------------------------------------
                'Construct zero-length ExtrudedSolids
                '-------------------------------------
                translation = New Vector(-(DimG.Value + 0.03), -DimC.Value * 0.05, 0)
                ' The roll about X by atan(0.125*DimB / (0.45*DimC)) is applied first, then the PI
                ' turn about Z. With the defaults, 0.01616075 / 0.0821817 ≈ 0.1967, so the roll is
                ' about 0.194 rad. If DimC is 0 and DimB > 0, the division gives +Infinity and
                ' ArcTan returns PI/2.
                rotation = New Vector(ArcTan(DimB.Value * 0.125 / (DimC.Value * 0.45)), 0, Math.PI)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                collectionOfPoints = New Collection(Of Position)

                ' The profile starts at the origin, widens to ±0.01 in Z at Y = 0.005, then tapers
                ' to ±0.005 at Y = 0.35*DimC. After the PI turn, local Y points to −Y, so the
                ' wedge reaches about 0.35*DimC toward −Y, tilted by the roll.
                Position = New Position(0, 0, 0)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0.005, -0.01)
                collectionOfPoints.Add(Position)
                Position = New Position(0, DimC.Value * 0.35, -0.005)
                collectionOfPoints.Add(Position)
                Position = New Position(0, DimC.Value * 0.35, 0.005)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0.005, 0.01)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0, 0)
                collectionOfPoints.Add(Position)

                ' The wedge is swept DimD − (DimG + 0.03) along local +X and reversed to −X, so it
                ' ends at X = −DimD, the same depth as ExtrudedSolid1/2.
                geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), DimD.Value - (DimG.Value + 0.03), True)
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("Switch1") = geometry3D
            End If

            If DimD.Value - (DimG.Value + 0.03) > 0 Then
                '-------------------------------------
                'Construct zero-length ExtrudedSolids
                '-------------------------------------
                translation = New Vector(-(DimG.Value + 0.03), DimC.Value * 0.45, 0)
                rotation = New Vector(ArcTan(DimB.Value * 0.125 / (DimC.Value * 0.45)), 0, Math.PI)

                mat = GetTransformationMatrix(translation, rotation)
                mat = matrix_at * mat

                g3dSys.SetActiveMatrix(New Matrix4X4)
                collectionOfPoints = New Collection(Of Position)

                Position = New Position(0, 0, 0)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0.005, -0.01)
                collectionOfPoints.Add(Position)
                Position = New Position(0, DimC.Value * 0.35, -0.005)
                collectionOfPoints.Add(Position)
                Position = New Position(0, DimC.Value * 0.35, 0.005)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0.005, 0.01)
                collectionOfPoints.Add(Position)
                Position = New Position(0, 0, 0)
                collectionOfPoints.Add(Position)

                geometry3D = New Projection3d(New LineString3d(collectionOfPoints), New Vector(1, 0, 0), DimD.Value - (DimG.Value + 0.03), True)
                geometry3D.Transform(mat)
                Me.SimplePhysical.Outputs("Switch2") = geometry3D
            End If

            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            matrix_at = GetTransformationMatrix(translation, rotation)

            'Physical Aspect - Outputs
            '------------------------------------------------------------
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            matrix_at = GetTransformationMatrix(translation, rotation)

            'Physical Aspect - Outputs
            '------------------------------------------------------------
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            matrix_at = GetTransformationMatrix(translation, rotation)

            'Physical Aspect - Outputs
            '------------------------------------------------------------
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            matrix_at = GetTransformationMatrix(translation, rotation)

            'Physical Aspect - Outputs
            '------------------------------------------------------------
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            matrix_at = GetTransformationMatrix(translation, rotation)

            'Physical Aspect - Outputs
            '------------------------------------------------------------
            translation = New Vector(0, 0, 0)
            rotation = New Vector(0, 0, 0)
            matrix_at = GetTransformationMatrix(translation, rotation)
        Catch ex As Exception
            ' A Throw with no argument rethrows the caught exception with its original stack
            ' trace, so failures reach the caller unchanged.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Evaluates the assembly.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub EvaluateAssembly()
        Try
            'Set the Equipment object
            _equipment = CType(Occurrence, Equipment)


            'Datum Output - 1
            '------------------------------------------------------------
            If Not DatumPoint1.HasBeenDeletedByUser Then
                ' Each output has three cases. If the user deleted it, it is left alone. If it is
                ' missing, it is created, which also evaluates it. If it exists and the user has
                ' not taken over its behaviour, it is re-evaluated so it follows changed inputs.
                If DatumPoint1.Output Is Nothing Then
                    'Create an output for the first time.
                    DatumPoint1.Output = CreateDatumPoint1()
                ElseIf Not IsBehaviorControlledByUser(DatumPoint1.Output) Then
                    'Evaluate the output, since the default behavior has not been overridden.
                    EvaluateDatumPoint1(DatumPoint1.Output)
                End If

                'If the output was deleted by the user, set the output.CanDeleteIndependently = True if the user has overridden the default behavior.
                DatumPoint1.CanDeleteIndependently = IsBehaviorControlledByUser(DatumPoint1.Output)
            End If


            'Cable Output - 1
            '------------------------------------------------------------
            If Not CablePort1.HasBeenDeletedByUser Then
                ' The same pattern as the datum point. CreateCablePort1 and EvaluateCablePort1
                ' read _equipment, so the assignment at the top of this method must come first.
                If CablePort1.Output Is Nothing Then
                    'Create an output for the first time.
                    CablePort1.Output = CreateCablePort1()
                ElseIf Not IsBehaviorControlledByUser(CablePort1.Output) Then
                    'Evaluate the output, since the default behavior has not been overridden.
                    EvaluateCablePort1(CablePort1.Output)
                End If

                'If the output was deleted by the user, set the output.CanDeleteIndependently = True if the user has overridden the default behavior.
                CablePort1.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort1.Output)
            End If


            'Cable Output - 2
            '------------------------------------------------------------
            If Not CablePort2.HasBeenDeletedByUser Then
                ' Port 2 depends on DimThruFeed, so input changes reach it only through
                ' EvaluateCablePort2 in this branch.
                If CablePort2.Output Is Nothing Then
                    'Create an output for the first time.
                    CablePort2.Output = CreateCablePort2()
                ElseIf Not IsBehaviorControlledByUser(CablePort2.Output) Then
                    'Evaluate the output, since the default behavior has not been overridden.
                    EvaluateCablePort2(CablePort2.Output)
                End If

                'If the output was deleted by the user, set the output.CanDeleteIndependently = True if the user has overridden the default behavior.
                CablePort2.CanDeleteIndependently = IsBehaviorControlledByUser(CablePort2.Output)
            End If

            ' This calls the class's own ICustomWeightCG implementation with the occurrence, after
            ' all three outputs are settled.
            EvaluateWeightCG(Occurrence)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Creates the cable output
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateCablePort1() As BusinessObject
        ' The port is identified by index 1 and the equipment's part number. It is evaluated
        ' straight away so it has a location before it is returned.
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 1, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort1.Output

        Dim businessObject As BusinessObject = cablePort

        EvaluateCablePort1(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates the cable output
    ''' </summary>
    ''' <param name="businessObject"></param>
    Private Sub EvaluateCablePort1(businessObject As BusinessObject)
        ' DirectCast requires the object to be a CablePort; any other type throws
        ' InvalidCastException.
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)

        'The assembly can choose to override the default behavior of symbol, which is used by the equipment
        'to appropriately do the port placement for this nozzle
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.PartManaged

        ' The same translation as Hub1: X = −DimF and Z = DimB/2 + DimE, which is −0.01905 and
        ' 0.085217 with the defaults.
        Dim translation As New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value)
        ' −PI/2 about Y sends local X to +Z: here q = √2/2 and B = −√2/2, so index 2 = −2qB = 1.
        ' The port normal therefore points along +Z in equipment coordinates.
        Dim rotation As New Vector(0, -Math.PI / 2, 0)

        ' The Physical shapes stay in local coordinates, but the port is placed by combining the
        ' equipment's own matrix with the local transform. This way each evaluation puts it at the
        ' equipment's current placement.
        Dim portMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(translation, rotation)

        ' Location takes the combined origin, and NormalVector takes the combined X axis.
        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis
    End Sub
    ''' <summary>
    ''' Creates the cable output
    ''' </summary>
    ''' <returns></returns>
    Private Function CreateCablePort2() As BusinessObject
        ' Index 2 distinguishes this port from port 1.
        Dim cablePort As New CablePort(_equipment.Part.PartNumber, 2, _equipment, False)
        cablePort.PortConstraint.ReferenceGeometry = CablePort2.Output

        Dim businessObject As BusinessObject = cablePort

        EvaluateCablePort2(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates the cable output
    ''' </summary>
    ''' <param name="businessObject"></param>
    Private Sub EvaluateCablePort2(businessObject As BusinessObject)
        Dim cablePort As CablePort = DirectCast(businessObject, CablePort)

        'The assembly can choose to override the default behavior of symbol, which is used by the equipment
        'to appropriately do the port placement for this nozzle
        cablePort.PortConstraint.PortPlacementType = PortPlacementType.PartManaged

        ' This Z lies DimThruFeed below port 1, at Hub2's placed end (−0.086995 with the
        ' defaults).
        Dim translation As New Vector(-DimF.Value, 0, DimB.Value / 2 + DimE.Value - DimThruFeed.Value)
        ' +PI/2 about Y sends local X to −Z, the opposite of port 1, so the two port normals point
        ' away from each other along Z.
        Dim rotation As New Vector(0, +Math.PI / 2, 0)

        Dim portMatrix As Matrix4X4 = _equipment.Matrix * GetTransformationMatrix(translation, rotation)

        cablePort.Location = portMatrix.Origin
        cablePort.NormalVector = portMatrix.XAxis
    End Sub

    ''' <summary>
    ''' Creates the datum point.
    ''' </summary>
    ''' <returns>PointShape.</returns>
    Private Function CreateDatumPoint1() As BusinessObject
        Dim position As New Position(0, 0, 0)
        ' The datum point is made in the ReferenceGeometry aspect, at the local origin, pointing
        ' along X.
        Dim datumConnectionPoint As GenericShape = CreateDatumShape("DatumPoint1", AspectID.ReferenceGeometry, AxisDirection.X, position, False)

        Dim businessObject As BusinessObject = datumConnectionPoint

        EvaluateDatumPoint1(businessObject)

        Return businessObject
    End Function

    ''' <summary>
    ''' Evaluates the datum point.
    ''' </summary>
    ''' <param name="businessObject">The business object.</param>
    Private Sub EvaluateDatumPoint1(businessObject As BusinessObject)
        ' CType converts the object to GenericShape; an object of an unrelated type makes the
        ' conversion fail.
        Dim datumConnectionPoint As GenericShape = CType(businessObject, GenericShape)
        Dim position As New Position(0, 0, 0)

        ' Every evaluation puts the point back at the equipment's own origin, so it stays at (0,
        ' 0, 0) while the user has not taken over its behaviour.
        SetChildPositonRelativeToParent(datumConnectionPoint, position)
    End Sub

    ''' <summary>
    ''' A thin wrapper over Math.Atan. Results lie between −PI/2 and PI/2; ±Infinity gives ±PI/2 and
    ''' NaN gives NaN.
    ''' </summary>
    Private Function ArcTan(ByVal d As Double) As Double
        Return Math.Atan(d)
    End Function

    ''' <summary>
    ''' The body is empty, so the call at the end of EvaluateAssembly sets no weight or centre of
    ''' gravity.
    ''' </summary>
    Public Sub EvaluateWeightCG(ByVal businessObject As BusinessObject) Implements ICustomWeightCG.EvaluateWeightCG

    End Sub

    ''' <summary>
    ''' A plain holder whose constructor copies one PipePortDef's values into public fields.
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

        Public Sub New(ByVal pipePortDef As PipePortDef)
            Me.EndPractice = pipePortDef.EndPractice
            Me.EndPreparation = pipePortDef.EndPreparation
            Me.EndStandard = pipePortDef.EndStandard
            Me.FlangeOrHubOutsideDiameter = pipePortDef.FlangeOrHubOutsideDiameter
            Me.FlangeOrHubThickness = pipePortDef.FlangeOrHubThickness
            Me.FlangeOrMechanicalGrooveWidth = pipePortDef.FlangeOrMechanicalGrooveWidth
            Me.FlangeProjectionOrSocketOffset = pipePortDef.FlangeProjectionOrSocketOffset
            ' FlangeProjection and SeatingDepth get their source values only when TerminationClass
            ' equals 5 and are 0 otherwise. FlangeProjectionOrSocketOffset and
            ' SeatingOrGrooveOrSocketDepth always receive the raw values.
            If pipePortDef.TerminationClass = 5 Then
                Me.FlangeProjection = pipePortDef.FlangeProjectionOrSocketOffset
                Me.SeatingDepth = pipePortDef.SeatingOrGrooveOrSocketDepth
            Else
                Me.FlangeProjection = 0
                Me.SeatingDepth = 0
            End If
            Me.FlowDirection = pipePortDef.FlowDirection
            Me.ID = pipePortDef.Id
            Me.LinerThicknessAtFaceOfFlange = pipePortDef.LinerThicknessAtFaceOfFlange
            Me.LinerThicknessAtInsideDiameter = pipePortDef.LinerThicknessAtInsideDiameter
            ' NPD keeps only the size; the units go separately into NPDUnitType.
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
    End Class
End Class
